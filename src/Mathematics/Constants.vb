Namespace Mathematics

''' <summary>
''' These conversion factors are fixed at compile time. Example: 180 × RadiansPerDegree = π.
''' </summary>
Public Class Constants

    ''' <summary>
    ''' Specifies the number of degrees in a radian.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DegreesPerRadian As Double = 180 / Math.PI

    ''' <summary>
    ''' Specifies the number of radians in a degree.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RadiansPerDegree As Double = Math.PI / 180

    ''' <summary>
    ''' Specifies two times pi.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TwoPi As Double = Math.PI * 2


End Class

End Namespace
