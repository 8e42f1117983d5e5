Imports System.Drawing

Public Class WMVWriterTests

    <Fact>
    Public Sub WritesFramesThatFfprobeReadsBack()
        ' A fresh GUID name keeps runs apart, and the Finally block deletes the file even when an
        ' assertion fails.
        Dim fileName As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".wmv")
        Try
            Using writer As New WMVWriter(fileName, 10, 64, 48)
                ' SetInput must come before Start, and the 64×48 bitmap matches the sizes given to
                ' the writer.
                writer.SetInput(New Bitmap(64, 48))
                writer.Start()
                For frame As Integer = 0 To 4
                    Using image As New Bitmap(64, 48)
                        Using g As Graphics = Graphics.FromImage(image)
                            ' Colours differ per frame: red rises and blue falls by 50, so frame 4
                            ' is (200, 0, 55).
                            g.Clear(Color.FromArgb(frame * 50, 0, 255 - frame * 50))
                        End Using
                        writer.AddFrame(image)
                    End Using
                Next
                writer.Stop()
            End Using

            ' -count_frames decodes the stream to count its frames, and csv=p=0 prints bare
            ' comma-separated values.
            Dim info As New ProcessStartInfo("ffprobe", "-v error -count_frames -select_streams v:0 -show_entries stream=codec_name,width,height,nb_read_frames -of csv=p=0 """ & fileName & """")
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            Using probe As Process = Process.Start(info)
                ' Standard output is drained before WaitForExit so that a full pipe cannot stall
                ' ffprobe.
                Dim output As String = probe.StandardOutput.ReadToEnd().Trim()
                probe.WaitForExit()
                ' The expected count is five frames, one per loop pass, at the writer's size.
                Assert.Equal("wmv2,64,48,5", output)
            End Using
        Finally
            IO.File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub RejectsFramesBeforeStartAndWidthsNotMultipleOfFour()
        Using writer As New WMVWriter(IO.Path.Combine(IO.Path.GetTempPath(), "unused.wmv"), 10, 64, 48)
            Assert.Throws(Of InvalidOperationException)(Sub() writer.AddFrame(New Bitmap(64, 48)))
            ' 62 is not a multiple of four, so SetInput refuses it, and Start then throws as well.
            Assert.Throws(Of ArgumentException)(Sub() writer.SetInput(New Bitmap(62, 48)))
            Assert.Throws(Of InvalidOperationException)(Sub() writer.Start())
        End Using
    End Sub

End Class
