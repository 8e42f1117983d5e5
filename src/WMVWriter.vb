' Records bitmaps as a WMV video through the unmanaged WMVCreator stream and writer, both built in
' the constructor with the same frame rate and size. Calls must go SetInput, then Start, then any
' number of AddFrame calls, then Stop; two flags enforce that order by throwing
' InvalidOperationException. Dispose releases both unmanaged objects.
Imports System.Drawing

Public Class WMVWriter
    Implements IDisposable

    Private _inputSet As Boolean
    Private _started As Boolean
    Private _stream As Unmanaged.WMVCreator.Stream
    Private _writer As Unmanaged.WMVCreator.Writer

    Public Sub New(fileName As String, framesPerSecond As Integer, width As Integer, height As Integer)

        _stream = New Zalrilia.Unmanaged.WMVCreator.Stream(framesPerSecond, width, height)

        _writer = New Zalrilia.Unmanaged.WMVCreator.Writer(fileName, framesPerSecond, width, height)

    End Sub

    Public Sub AddFrame(frame As Bitmap)
        If Not _started Then
            Throw New InvalidOperationException("Cannot add frames unless the writer has been started.  Call Start before calling AddFrame.")
        End If
        If frame Is Nothing Then
            Throw New ArgumentNullException("frame")
        End If

        _writer.AddFrame(frame)

    End Sub
    ''' <summary>
    ''' Checks that both sides are multiples of 4 before handing the image to the writer; 640x480
    ''' passes, while 640x482 fails on height because 482 Mod 4 is 2.
    ''' </summary>
    Public Sub SetInput(inputImage As Bitmap)

        'Note that the dimensions must be a MULTIPLE of 4x4, not just the width.

        If inputImage Is Nothing Then
            Throw New ArgumentNullException("inputImage")
        End If

        If inputImage.Width Mod 4 <> 0 Then
            Throw New ArgumentException("inputImage width must be a multiple of 4. (inputImage.Width=" & inputImage.Width.ToString & ")")
        End If
        If inputImage.Height Mod 4 <> 0 Then
            Throw New ArgumentException("inputImage height must be a multiple of 4.  (inputImage.Height=" & inputImage.Height.ToString & ")")
        End If

        _writer.SetupInput(inputImage)
        _inputSet = True

    End Sub
    Public Sub Start()
        If Not Me._inputSet Then
            Throw New InvalidOperationException("Call SetInput before calling Start.")
        End If
        _writer.StartWriting()
        _started = True
    End Sub
    ''' <summary>
    ''' Clears the started flag so AddFrame throws again, while the input stays set, so Start can
    ''' follow without another SetInput.
    ''' </summary>
    Public Sub [Stop]()
        _writer.StopWriting()
        _started = False
    End Sub

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes a second Dispose do nothing; both objects are disposed whether or
        ' not disposing is True.
        If Not Me.disposedValue Then
            If _writer IsNot Nothing Then
                _writer.Dispose()
            End If
            If _stream IsNot Nothing Then
                _stream.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
