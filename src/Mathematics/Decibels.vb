Imports System.Math

Namespace Mathematics

Public Class Decibels

    ''' <summary>
    ''' Returns the value of the level of energy in dB
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertLinearTodB(ByVal value As Single, _
                                             ByVal referenceLevel As Single, _
                                             ByVal isPower As Boolean _
                                            ) As Single

        ' Non-positive input is set to -99 before scaling, which gives -990 dB for power and -1980
        ' dB for amplitude.
        If value <= 0! Then
            value = -99.0!
        Else
            ' A reference of 0 or less is treated as 1.
            If referenceLevel > 0.0! Then
                value = CSng(System.Math.Log10(value / referenceLevel))
            Else
                value = CSng(System.Math.Log10(value))
            End If
        End If

        ' Power uses 10·log10 and amplitude uses 20·log10, so a ratio of 10 gives 10 dB or 20 dB.
        If isPower = True Then
            Return value * 10.0!
        Else
            Return value * 20.0!
        End If

    End Function

    ''' <summary>
    ''' Returns the value of the level of energy in Absolute units from dB
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="referenceLevel"></param>
    ''' <param name="isPower"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertdBToLinear(ByVal value As Single, _
                                             ByVal referenceLevel As Single, _
                                             ByVal isPower As Boolean _
                                            ) As Single

        If isPower = True Then
            ' The reference is used as given, without the fallback to 1, so round trips match only
            ' for a positive reference.
            Return CSng(Pow(10.0, value / 10.0!) * referenceLevel)
        Else
            Return CSng(Pow(10.0, value / 20.0!) * referenceLevel)
        End If

    End Function

End Class

End Namespace
