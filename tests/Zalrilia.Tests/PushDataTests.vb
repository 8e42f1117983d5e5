Imports System.Drawing

Public Class PushDataTests

    <Fact>
    Public Sub ImageGoesToClipboardAndAudioIsRefused()
        Dim push As New PushData()
        push(PushData.Type.Image) = New Bitmap(8, 8)
        ' Mono's X11 clipboard takes the image but gives Nothing back from GetImage (Mono's limit),
        ' so ContainsImage is what shows that it arrived.
        Assert.True(Windows.Forms.Clipboard.ContainsImage())

        Assert.Throws(Of PushDataException)(Sub() push(PushData.Type.Audio) = New Bitmap(8, 8))
    End Sub

End Class
