Namespace Mathematics

''' <summary>
''' An implementation of a complex number class
''' </summary>
''' <remarks></remarks>
<Serializable> _
Public Structure Complex : Implements IComparable(Of Complex)

    Public Real As Single
    Public Imaginary As Single

    Public Property ImaginaryComponent() As Single
        Get
            Return Imaginary
        End Get
        Set(ByVal value As Single)
            Imaginary = value
        End Set
    End Property

    Public ReadOnly Property IsNonZero() As Boolean
        Get
            If Real = 0.0! AndAlso Imaginary = 0.0! Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Property Magnitude() As Single
        Get
            ' The squares are computed in Double, so parts near the Single limit do not overflow
            ' before the square root.
            Return CSng(System.Math.Sqrt(System.Math.Pow(Real, 2) + System.Math.Pow(Imaginary, 2)))
        End Get
        Set(ByVal Value As Single)
            'Scale real and imaginary values so as to modify the 
            'magnitude of the complex value to the desired value.

            'Get the current magnitude
            Dim currentMagnitude As Double = System.Math.Sqrt(System.Math.Pow(Real, 2) + System.Math.Pow(Imaginary, 2))

            'If the current magnitude is greater than 0, then modify
            If currentMagnitude > 0 Then
                ' Scaling both parts by the same factor keeps the phase. Example: (3, 4) set to
                ' magnitude 10 becomes (6, 8).
                Dim multiplier As Double = Value / currentMagnitude

                Real = CSng(Real * multiplier)
                Imaginary = CSng(Imaginary * multiplier)
            Else
                'Otherwise, this value is completely real (has no imaginary compoent).
                Real = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the phase of Z in degrees (between -180 and +180).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Phase() As Single
        Get
            ' Atan2 gives -180 to +180 degrees, and a zero value has phase 0.
            Return CSng(CSng(Constants.DegreesPerRadian) * System.Math.Atan2(Imaginary, Real))
        End Get
        Set(ByVal Value As Single)
            'Set the magnitude so as to calculate the portion of the point from which
            'we will determine the real and imaginary components of the number
            Dim Magnitude As Double = System.Math.Sqrt(System.Math.Pow(Real, 2) + System.Math.Pow(Imaginary, 2))

            'Determine the new real and imaginary components based on the angle provided
            Real = CSng(Magnitude * System.Math.Cos(CSng(Constants.RadiansPerDegree) * Value))
            ' The current magnitude is kept, so setting a phase on a zero value leaves it zero.
            Imaginary = CSng(Magnitude * System.Math.Sin(CSng(Constants.RadiansPerDegree) * Value))
        End Set
    End Property

    ''' <summary>
    ''' The phase is modified to a value between 0 and 359 degrees
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Phase360() As Single
        Get
            Dim result As Single = Me.Phase
            ' Example: -90 becomes 270.
            If result < 0 Then result += 360.0!
            Return result
        End Get
    End Property

    Public Property RealComponent() As Single
        Get
            Return Real
        End Get
        Set(ByVal Value As Single)
            Real = Value
        End Set
    End Property

    Public Sub New(ByVal real As Single, ByVal imaginary As Single)
        Me.Real = real
        Me.Imaginary = imaginary
    End Sub

    Public Sub New(ByVal magnitude As Single, ByVal phase As Single, ByVal extraArg As Boolean)
        ' extraArg is ignored; it only gives this constructor a signature distinct from (real,
        ' imaginary). Magnitude must be set first: on the zeroed value it fills Real, and the
        ' phase setter then rotates that length. Example: magnitude 2 and phase 90 give about (0,
        ' 2).
        Me.Magnitude = magnitude
        Me.Phase = phase
    End Sub

#Region "  IComparable(Of Complex)  "

    ''' <summary>
    ''' The current implementation performs a comparison based on the 
    ''' magnitudes of the arguments.  There is no meaning the value of 
    ''' the "relative" phases of complex values.
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As Complex _
                             ) As Integer Implements IComparable(Of Mathematics.Complex).CompareTo

        ' Squared magnitudes sort the same as magnitudes and avoid the square root. Phase is
        ' ignored, so (1, 0) and (0, 1) compare as 0 even though = reports them as different.
        Dim thisMagnitude As Double = Me.MagnitudeSquared
        Dim otherMagnitude As Double = other.MagnitudeSquared

        If thisMagnitude > otherMagnitude Then Return 1
        If otherMagnitude > thisMagnitude Then Return -1
        Return 0

    End Function

#End Region

    ''' <summary>
    ''' Returns the Complex Conjugate of C1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Conjugate() As Complex

        ' Conjugate is the implicit return variable and starts at zero.
        Conjugate.Real = Real
        Conjugate.Imaginary = -Imaginary

    End Function

    Public Function MagnitudeSquared() As Single

        ' Parts above about 1.8e19 give an infinite Single result, and CompareTo then sees such
        ' values as equal.
        Return CSng(System.Math.Pow(Real, 2) + System.Math.Pow(Imaginary, 2))

    End Function

    Public Sub Initialize()
        Real = 0.0!
        Imaginary = 0.0!
    End Sub

    ''' <summary>
    ''' Rotates the current value in the complex plane, then removes its 
    ''' imaginary component.
    ''' </summary>
    ''' <param name="normalizationAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Normalize(ByVal normalizationAngle As Single _
                             ) As Complex

        Dim OffsetVector As New Complex(1.0!, 0.0!)

        'Get a rotation vector 90 degrees less than the current offset
        OffsetVector.Phase = normalizationAngle - 90.0!

        'Get the cross-product of the current value and the offset vector.  If this 
        'value is greater than or equal to 0, then the angular difference between 
        'OffsetVector and the current value is between -90 to 90 degrees.
        If Me.Real * OffsetVector.Real - Me.Imaginary * OffsetVector.Imaginary >= 0.0! Then
            ' The test is the real part of Me times OffsetVector. It is non-negative when phase +
            ' normalizationAngle - 90 lies within ±90 degrees. Example: with normalizationAngle
            ' 90, OffsetVector is (1, 0), so the sign follows Real. A zero value returns 0.
            Return New Complex(Me.Magnitude, 0.0!)
        Else
            Return New Complex(-Me.Magnitude, 0.0!)
        End If

    End Function

    ''' <summary>
    ''' Returns an imaginary normalization of the phase about the normalization angle.
    ''' </summary>
    ''' <param name="normalizationAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NormalizePhase(ByVal normalizationAngle As Single _
                             ) As Single

        ' Returns 0 where Normalize with the same angle gives a positive result, and 180 where it
        ' gives a negative one.
        Dim OffsetVector As New Complex(1.0!, 0.0!)

        'Get a rotation vector 90 degrees less than the current offset
        OffsetVector.Phase = normalizationAngle - 90.0!

        'Get the cross-product of the current value and the offset vector.  If this 
        'value is greater than or equal to 0, then the angular difference between 
        'OffsetVector and the current value is between -90 to 90 degrees.
        If Me.Real * OffsetVector.Real - Me.Imaginary * OffsetVector.Imaginary >= 0.0! Then
            'If Me > 0 
            Return 0.0!
        Else
            'If me < 0
            Return 180.0!
        End If


    End Function

    ''' <summary>
    ''' Returns the square root of a complex number.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SquareRoot(ByVal value As Complex _
                                      ) As Complex

        ' The result starts at zero, so Magnitude must be set before Phase. Halving a phase in
        ' -180..180 keeps Real at zero or above. Example: -4 has phase 180 and gives about (0, 2).
        SquareRoot.Magnitude = CSng(System.Math.Sqrt(value.Magnitude))
        SquareRoot.Phase = value.Phase / 2.0!

    End Function

    Public Function ToComplexDouble() As ComplexDouble

        Return New ComplexDouble(Real, Imaginary)

    End Function

    ''' <summary>
    ''' Returns the sum of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal C1 As Complex, ByVal C2 As Complex) As Complex
        Return New Complex(C1.Real + C2.Real, C1.Imaginary + C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the difference between two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal C1 As Complex, ByVal C2 As Complex) As Complex
        Return New Complex(C1.Real - C2.Real, C1.Imaginary - C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As Complex, ByVal C2 As Complex) As Complex
        ' (a + bi)(c + di) = (ac - bd) + (bc + ad)i; for example (1 + 2i)(3 + 4i) = -5 + 10i.
        Return New Complex((C1.Real * C2.Real) - (C1.Imaginary * C2.Imaginary), (C1.Imaginary * C2.Real) + (C1.Real * C2.Imaginary))
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As Complex, ByVal R2 As Double) As Complex
        ' The product is computed in Double, then narrowed to Single for the constructor.
        Return New Complex(R2 * C1.Real, R2 * C1.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As Complex, ByVal R2 As Single) As Complex
        Return New Complex(R2 * C1.Real, R2 * C1.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="R1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal R1 As Single, ByVal C2 As Complex) As Complex
        Return New Complex(R1 * C2.Real, R1 * C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the ratio of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal C1 As Complex, ByVal C2 As Complex) As Complex
        ' Multiplying by the conjugate makes the denominator real. Example: (1 + i) / (1 - i) = 2i
        ' / 2 = i. A zero divisor gives infinite or NaN parts rather than an exception.
        Dim Numerator As Complex = C1 * C2.Conjugate()
        Dim Denominator As Single = C2.MagnitudeSquared()
        Return Numerator / Denominator
    End Operator

    ''' <summary>
    ''' Divides a complex number by a real number.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal C1 As Complex, ByVal R2 As Single) As Complex
        Return New Complex(C1.Real / R2, C1.Imaginary / R2)
    End Operator

    ''' <summary>
    ''' Divides a complex number by a real number.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal C1 As Complex, ByVal R2 As Double) As Complex
        Return New Complex(CSng(C1.Real / R2), CSng(C1.Imaginary / R2))
    End Operator

    ''' <summary>
    ''' Divides a real number by a complex number.
    ''' </summary>
    ''' <param name="R1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal R1 As Single, ByVal C2 As Complex) As Complex
        Dim Numerator As Complex = R1 * C2.Conjugate()
        Dim Denominator As Single = C2.MagnitudeSquared()
        Return Numerator / Denominator
    End Operator

    ''' <summary>
    ''' Tests if two complex objects are equivalent.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal C1 As Complex, ByVal C2 As Complex) As Boolean
        ' This is an exact float comparison, so values reached by different rounding paths may
        ' differ, and NaN parts are never equal.
        Return (C1.Real = C2.Real AndAlso C1.Imaginary = C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Tests if two complex objects are different.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal C1 As Complex, ByVal C2 As Complex) As Boolean
        Return Not (C1.Real = C2.Real AndAlso C1.Imaginary = C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Casts a value to a complex number by adding an imaginary component of 0.
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal Obj As Single) As Complex
        Return New Mathematics.Complex(Obj, 0.0!)
    End Operator

    ''' <summary>
    ''' Converts a ComplexDouble to a Complex value
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal Obj As ComplexDouble) As Complex
        ' Each part is rounded to Single, and the conversion is implicit, so the precision loss
        ' needs no cast. Values beyond the Single range become infinity.
        Return New Mathematics.Complex(CSng(Obj.Real), CSng(Obj.Imaginary))
    End Operator

End Structure

End Namespace
