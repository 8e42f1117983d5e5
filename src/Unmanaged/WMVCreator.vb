Namespace Unmanaged.WMVCreator

    ''' <summary>
    ''' The format of one video stream: frame rate and frame size.
    ''' </summary>
    Public Class Stream
        Implements IDisposable

        Private _framesPerSecond As Integer
        Private _width As Integer
        Private _height As Integer

        Public Sub New(ByVal framesPerSecond As Integer, ByVal width As Integer, ByVal height As Integer)
            _framesPerSecond = framesPerSecond
            _width = width
            _height = height
        End Sub

        ''' <summary>
        ''' The stream holds no resources of its own.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Encodes Windows Media Video (wmv2) through an ffmpeg child process: each frame's pixels
    ''' go to its standard input as raw 32-bit BGRA, and ffmpeg writes the file at the writer's
    ''' frame rate and size.
    ''' </summary>
    Public Class Writer
        Implements IDisposable

        Private _fileName As String
        Private _framesPerSecond As Integer
        Private _width As Integer
        Private _height As Integer
        Private _inputWidth As Integer
        Private _inputHeight As Integer
        Private _process As Process

        Public Sub New(ByVal fileName As String, ByVal framesPerSecond As Integer, ByVal width As Integer, ByVal height As Integer)
            _fileName = fileName
            _framesPerSecond = framesPerSecond
            _width = width
            _height = height
        End Sub

        ''' <summary>
        ''' Takes the size of the frames that will be added from the given image.
        ''' </summary>
        Public Sub SetupInput(ByVal inputImage As Drawing.Bitmap)
            _inputWidth = inputImage.Width
            _inputHeight = inputImage.Height
        End Sub

        ''' <summary>
        ''' Starts ffmpeg, which reads frames of the input size and writes them at the output size.
        ''' </summary>
        Public Sub StartWriting()
            Dim info As New ProcessStartInfo("ffmpeg")
            info.Arguments = String.Format("-y -loglevel error -f rawvideo -pix_fmt bgra -s {0}x{1} -r {2} -i - -c:v wmv2 -s {3}x{4} -r {2} ""{5}""",
                                           _inputWidth, _inputHeight, _framesPerSecond, _width, _height, _fileName)
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            _process = Process.Start(info)
        End Sub

        ''' <summary>
        ''' Sends one frame of the input size, row by row.
        ''' </summary>
        Public Sub AddFrame(ByVal frame As Drawing.Bitmap)
            Dim data As Drawing.Imaging.BitmapData = frame.LockBits(New Drawing.Rectangle(0, 0, _inputWidth, _inputHeight), Drawing.Imaging.ImageLockMode.ReadOnly, Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim row(_inputWidth * 4 - 1) As Byte
            Try
                For y As Integer = 0 To _inputHeight - 1
                    Runtime.InteropServices.Marshal.Copy(IntPtr.Add(data.Scan0, y * data.Stride), row, 0, row.Length)
                    _process.StandardInput.BaseStream.Write(row, 0, row.Length)
                Next
            Finally
                frame.UnlockBits(data)
            End Try
        End Sub

        ''' <summary>
        ''' Closes ffmpeg's input and waits for it to finish the file.
        ''' </summary>
        Public Sub StopWriting()
            If _process Is Nothing Then Return
            _process.StandardInput.Close()
            _process.WaitForExit()
            Dim exitCode As Integer = _process.ExitCode
            _process.Dispose()
            _process = Nothing
            If exitCode <> 0 Then Throw New InvalidOperationException("ffmpeg could not write " & _fileName & " (exit code " & exitCode & ").")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _process IsNot Nothing Then StopWriting()
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
