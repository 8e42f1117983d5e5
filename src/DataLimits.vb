<Serializable> Public Class DataLimits : Implements ICloneable

#Region "  Private  "

    Private _Imaginary As Mathematics.Range

    Private _MagnitudeMaximum As Single

    Private _Phase As Mathematics.Range

    Private _Real As Mathematics.Range

#End Region

#Region "  Public  "

    Public Property Imaginary() As Mathematics.Range
        Get
            Return Me._Imaginary
        End Get
        Set(ByVal value As Mathematics.Range)
            Me._Imaginary = value
        End Set
    End Property

    Public Property MagnitudeMaximum() As Single
        Get
            Return Me._MagnitudeMaximum
        End Get
        Set(ByVal value As Single)
            Me._MagnitudeMaximum = value
        End Set
    End Property

    Public Property Phase() As Mathematics.Range
        Get
            Return Me._Phase
        End Get
        Set(ByVal value As Mathematics.Range)
            Me._Phase = value
        End Set
    End Property

    Public Property Real() As Mathematics.Range
        Get
            Return Me._Real
        End Get
        Set(ByVal value As Mathematics.Range)
            Me._Real = value
        End Set
    End Property

#End Region

#Region "  ICloneable  "

    Public Function Clone() As Object _
        Implements System.ICloneable.Clone

        Return MemberwiseClone()

    End Function

#End Region

    ''' <summary>
    ''' Each range is widened first, then optionally mirrored about zero using the widened bounds.
    ''' Example: Real 2 to 5 becomes -5 to 5.
    ''' </summary>
    Public Sub IncreaseDifferences(ByVal makeSymmetric As Boolean)

        Me.Imaginary = IncreaseDifference(Imaginary.Low, _
                                          Imaginary.High)

        Me.Real = IncreaseDifference(Real.Low, Real.High)

        Me.Phase = IncreaseDifference(Phase.Low, Phase.High)

        'If the data is to be made symmetric, then find the 
        'max value for every field and then set the value lows
        'to (-1) * that maximum
        Dim maxValue As Single
        If makeSymmetric = True Then

            'Set the maximum of the lows and highs as the high for
            'that row.
            With Imaginary

                ' The larger absolute bound becomes both limits, so -3 to 1 becomes -3 to 3.
                maxValue = Math.Max(Math.Abs(Imaginary.Low), Math.Abs(Imaginary.High))
                Me.Imaginary = New Mathematics.Range(-maxValue, maxValue)
            End With


            'Set the maximum of the lows and highs as the high for
            'that row.
            With Phase
                maxValue = Math.Max(Math.Abs(Phase.Low), _
                        Math.Abs(Phase.High))
                Me.Phase = New Mathematics.Range(-maxValue, maxValue)
            End With


            'Set the maximum of the lows and highs as the high for
            'that row.
            With Real
                maxValue = Math.Max(Math.Abs(Real.Low), Math.Abs(Real.High))
                Me.Real = New Mathematics.Range(-maxValue, maxValue)

            End With

        End If


    End Sub

    Public Shared Function IncreaseDifference(ByVal minimum As Single _
                                              , ByVal maximum As Single _
                                             ) As Mathematics.Range

        Dim ratio As Double
        ' When both bounds are zero, a tiny span around zero keeps the range from having zero
        ' width.
        If minimum = 0.0! And maximum = 0.0! Then
            minimum = -0.000000000000000000000000000001!
            maximum = 0.000000000000000000000000000001!
        ElseIf maximum > 0.0! Then
            ' Bounds within 1% of each other are spread by 10%: 100 to 100 becomes 90 to 110. A
            ' negative minimum gives a negative ratio and leaves the range unchanged.
            ratio = minimum / maximum
            If 0.99 < ratio And ratio < 1.01 Then
                minimum *= 0.9
                maximum *= 1.1
            End If
        Else
            ' When the maximum is zero or less, the ratio is taken the other way so two equal
            ' negatives still widen: -100 to -100 becomes -110 to -90.
            ratio = maximum / minimum
            If 0.99 < ratio And ratio < 1.01 Then
                minimum *= 1.1
                maximum *= 0.9
            End If
        End If

        Return New Mathematics.Range(minimum, maximum)

    End Function

End Class
