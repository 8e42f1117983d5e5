Imports Zalrilia.Mathematics

Namespace Mathematics

''' <summary>
''' An implementation of a complex number class
''' </summary>
''' <remarks></remarks>
<Serializable> _
Public Structure ComplexDouble

    Public Real As Double
    Public Imaginary As Double

    Public ReadOnly Property IsNonZero() As Boolean
        Get
            If Real = 0 AndAlso Imaginary = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Property Magnitude() As Double
        Get
            ' ^ uses Math.Pow, so parts above about 1.3e154 overflow to infinity.
            Return System.Math.Sqrt((Real ^ 2) + (Imaginary ^ 2))
        End Get
        Set(ByVal Value As Double)
            'Scale real and imaginary values so as to modify the 
            'magnitude of the complex value to the desired value.

            'Get the current magnitude
            Dim currentMagnitude As Double = System.Math.Sqrt((Real ^ 2) + (Imaginary ^ 2))

            'If the current magnitude is greater than 0, then modify
            If currentMagnitude > 0 Then
                ' Scaling both parts keeps the phase. Example: (3, 4) set to 10 becomes (6, 8).
                Dim multiplier As Double = Value / currentMagnitude

                Real *= multiplier
                Imaginary *= multiplier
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
    Public Property Phase() As Double
        Get
            ' The range is -180 to +180 degrees, and a zero value gives 0.
            Return Constants.DegreesPerRadian * System.Math.Atan2(Imaginary, Real)
        End Get
        Set(ByVal Value As Double)
            'Set the magnitude so as to calculate the portion of the point from which
            'we will determine the real and imaginary components of the number
            Dim Magnitude As Double = System.Math.Sqrt((Real ^ 2) + (Imaginary ^ 2))

            'Determine the new real and imaginary components based on the angle provided
            Real = Magnitude * System.Math.Cos(Constants.RadiansPerDegree * Value)
            ' The current magnitude is kept, so a zero value stays zero whatever phase is set.
            Imaginary = Magnitude * System.Math.Sin(Constants.RadiansPerDegree * Value)
        End Set
    End Property

    Public Sub New(ByVal real As Double, ByVal imaginary As Double)

        Me.Real = real
        Me.Imaginary = imaginary

    End Sub

    Public Sub Initialize()
        Real = 0.0!
        Imaginary = 0.0!
    End Sub

    ''' <summary>
    ''' Returns the Complex Conjugate of C1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Conjugate() As ComplexDouble
        ' Conjugate is the implicit return variable and starts at zero.
        Conjugate.Real = Real
        Conjugate.Imaginary = -Imaginary
    End Function

    Public Function GetMagnitudeSquared() As Double
        Return (Real ^ 2) + (Imaginary ^ 2)
    End Function

    ''' <summary>
    ''' Rotates the current value in the complex plane, then removes its 
    ''' imaginary component.
    ''' </summary>
    ''' <param name="normalizationAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Normalize(ByVal normalizationAngle As Double _
                             ) As Double

        Try
            ' Any exception in this block is caught, and the function then returns 0, the default
            ' Double.
            Dim OffsetVector As New Complex(1.0!, 0.0!)

            'Get a rotation vector 90 degrees less than the current offset
            OffsetVector.Phase = CSng(normalizationAngle - 90.0)

            'Get the cross-product of the current value and the offset vector.  If this 
            'value is greater than or equal to 0, then the angular difference between 
            'OffsetVector and the current value is between -90 to 90 degrees.
            If Me.Real * OffsetVector.Real - Me.Imaginary * OffsetVector.Imaginary >= 0.0! Then
                ' OffsetVector is a Single Complex, so the reference direction has only Single
                ' precision. The test is the real part of Me times OffsetVector; with
                ' normalizationAngle 90 the sign follows Real.
                Return Me.Magnitude
            Else
                Return -Me.Magnitude
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns an imaginary normalization of the phase about the normalization angle.
    ''' </summary>
    ''' <param name="normalizationAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NormalizePhase(ByVal normalizationAngle As Double _
                             ) As Double

        ' Gives 0 where Normalize with the same angle is positive, and 180 where it is negative.
        Dim OffsetVector As New Complex(1.0!, 0.0!)

        'Get a rotation vector 90 degrees less than the current offset
        OffsetVector.Phase = CSng(normalizationAngle - 90.0)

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
    Public Shared Function SquareRoot(ByVal value As ComplexDouble _
                                      ) As ComplexDouble

        ' Magnitude must be set before Phase: on the zero result the magnitude setter fills Real,
        ' and the phase setter then rotates it. Example: -9 gives about (0, 3).
        SquareRoot.Magnitude = System.Math.Sqrt(value.Magnitude)
        SquareRoot.Phase = value.Phase / 2.0!

    End Function

    Public Function ToComplex() As Complex

        ' Each part is rounded to Single, and magnitudes beyond the Single range become infinity.
        Return New Complex(CSng(Real), CSng(Imaginary))

    End Function

    ''' <summary>
    ''' Returns the sum of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As ComplexDouble
        Return New ComplexDouble(C1.Real + C2.Real, C1.Imaginary + C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the difference between two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As ComplexDouble
        Return New ComplexDouble(C1.Real - C2.Real, C1.Imaginary - C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As ComplexDouble
        ' (a + bi)(c + di) = (ac - bd) + (bc + ad)i.
        Return New ComplexDouble((C1.Real * C2.Real) - (C1.Imaginary * C2.Imaginary), (C1.Imaginary * C2.Real) + (C1.Real * C2.Imaginary))
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As ComplexDouble, ByVal R2 As Single) As ComplexDouble
        Return New ComplexDouble(R2 * C1.Real, R2 * C1.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="R1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal R1 As Single, ByVal C2 As ComplexDouble) As ComplexDouble
        Return New ComplexDouble(R1 * C2.Real, R1 * C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal C1 As ComplexDouble, ByVal R2 As Double) As ComplexDouble
        Return New ComplexDouble(R2 * C1.Real, R2 * C1.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the product of a complex number and a real number
    ''' </summary>
    ''' <param name="R1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal R1 As Double, ByVal C2 As ComplexDouble) As ComplexDouble
        Return New ComplexDouble(R1 * C2.Real, R1 * C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Returns the ratio of two complex numbers.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As ComplexDouble
        ' Multiplying by the conjugate makes the denominator real. A zero divisor yields infinite
        ' or NaN parts, not an exception.
        Dim Numerator As ComplexDouble = C1 * C2.Conjugate()
        Dim Denominator As Double = C2.GetMagnitudeSquared()
        Return Numerator / Denominator
    End Operator

    ''' <summary>
    ''' Divides a complex number by a real number.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="R2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal C1 As ComplexDouble, ByVal R2 As Double) As ComplexDouble
        ' Division by zero gives infinite or NaN parts.
        Return New ComplexDouble(C1.Real / R2, C1.Imaginary / R2)
    End Operator

    ''' <summary>
    ''' Divides a real number by a complex number.
    ''' </summary>
    ''' <param name="R1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal R1 As Double, ByVal C2 As ComplexDouble) As ComplexDouble
        Dim Numerator As ComplexDouble = R1 * C2.Conjugate()
        Dim Denominator As Double = C2.GetMagnitudeSquared()
        Return Numerator / Denominator
    End Operator

    ''' <summary>
    ''' Tests if two complex objects are equivalent.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As Boolean
        ' This is an exact Double comparison, and NaN parts are never equal.
        Return (C1.Real = C2.Real AndAlso C1.Imaginary = C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Tests if two complex objects are different.
    ''' </summary>
    ''' <param name="C1"></param>
    ''' <param name="C2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal C1 As ComplexDouble, ByVal C2 As ComplexDouble) As Boolean
        Return Not (C1.Real = C2.Real AndAlso C1.Imaginary = C2.Imaginary)
    End Operator

    ''' <summary>
    ''' Casts a value to a complex number by adding an imaginary component of 0.
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal Obj As Double) As ComplexDouble
        Return New Mathematics.ComplexDouble(Obj, 0.0!)
    End Operator

    Public Shared Widening Operator CType(ByVal Obj As Complex) As ComplexDouble
        ' Single parts widen to Double exactly, but no precision is gained.
        Return New Mathematics.ComplexDouble(Obj.Real, Obj.Imaginary)
    End Operator

End Structure

End Namespace
