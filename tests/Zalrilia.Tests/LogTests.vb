Imports System.IO
Imports System.Threading
Imports System.Xml.Xsl
Imports Zalrilia.Tools

''' <summary>
''' Log keeps shared state, so its tests run one at a time (xunit.runner.json), each on log files
''' of its own name in Application.DataDirectory.
''' </summary>
Public Class LogTests
    Implements IDisposable

    ''' <summary>
    ''' A random suffix of eight hex characters gives each test instance log files of its own. xUnit
    ''' creates a new instance for every test.
    ''' </summary>
    Private ReadOnly _name As String = "LogTest" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Private Function _Path(fileName As String) As String
        ' Log.Create places its files under Application.DataDirectory, so the tests read and
        ' delete them there.
        Return Path.Combine(Zalrilia.Application.DataDirectory(), fileName)
    End Function

    Private Function _Text() As String
        ' Reads the text log through Log itself and decodes it as ASCII.
        Return Text.Encoding.ASCII.GetString(Log.ReadAllBytesText())
    End Function

    ''' <summary>
    ''' xUnit calls Dispose after each test. It deletes the three files Log.Create makes: name.log,
    ''' nameLog.xml and nameLog.xsl. File.Delete does nothing for a missing file.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each fileName As String In {_name & ".log", _name & "Log.xml", _name & "Log.xsl"}
            File.Delete(_Path(fileName))
        Next
    End Sub

    <Fact>
    Public Sub CreateWritesLogsWhoseXmlTransformsToHtml()
        Log.Create(_name)
        Log.WriteInfo("check", "first entry")

        ' The text log opens with a version header.
        Assert.StartsWith("LogFile Version: ", File.ReadAllText(_Path(_name & ".log")))
        ' The XML log holds a systemdata element whose item values include the name of this
        ' machine.
        Dim items = XDocument.Load(_Path(_name & "Log.xml")).Root.Element("systemdata").Elements("item").Select(Function(e) e.Element("value").Value)
        Assert.Contains("OperatingSystem_CSName: " & Net.Dns.GetHostName(), items)

        ' Applying the generated stylesheet to the XML log must produce output that carries the
        ' version line and the entry. This shows the XSL matches the XML layout.
        Dim transform As New XslCompiledTransform()
        transform.Load(_Path(_name & "Log.xsl"))
        Dim html As New StringWriter()
        transform.Transform(_Path(_name & "Log.xml"), Nothing, html)
        Assert.Contains(", Version: ", html.ToString())
        Assert.Contains("first entry", html.ToString())

        ' The same version again keeps the entries.
        Log.Create(_name)
        ' Calling Create again keeps the earlier entry in both the XML log and the text log.
        Assert.Contains("first entry", File.ReadAllText(_Path(_name & "Log.xml")))
        Assert.Contains("LogEvent: first entry", _Text())
    End Sub

    <Fact>
    Public Sub WritersAddTheirLinesToBothFiles()
        Log.Create(_name)
        ' Each writer maps to a text prefix and an XML element: WriteInfo gives LogEvent and info;
        ' WriteEvent gives LogEvent and error/event; Errors gives Error and error/debug;
        ' WriteError with a type gives Error and error/custom; a forced Trace gives LogTrack and
        ' info/trace.
        Log.WriteInfo("note", "an info")
        Log.WriteEvent("an event")
        Log.Errors("an error")
        Log.WriteError("custom", "a typed error")
        Log.Trace("a forced trace", True)
        Log.Trace("an unforced trace")

        Dim text As String = _Text()
        For Each line As String In {"LogEvent: an info", "LogEvent: an event", "Error: an error", "Error: a typed error", "LogTrack: a forced trace"}
            Assert.Contains(line & Environment.NewLine, text)
        Next
        ' Trace without the forcing flag writes nothing to the text log in this setup.
        Assert.DoesNotContain("an unforced trace", text)

        ' Only info and error elements are kept. They must appear in the order they were written,
        ' shown as element/type/message.
        Dim entries = XDocument.Load(New MemoryStream(Log.ReadAllBytesXML())).Root.Elements().Where(Function(e) e.Name = "info" OrElse e.Name = "error").
            Select(Function(e) e.Name.LocalName & "/" & e.Element("type").Value & "/" & e.Element("message").Value)
        Assert.Equal({"info/note/an info", "error/event/an event", "error/debug/an error", "error/custom/a typed error", "info/trace/a forced trace"}, entries)
        Assert.True(Log.ErrorOccurred)
    End Sub

    <Fact>
    Public Sub WriteErrorWritesInnerExceptionFirstAndRestoresCulture()
        Log.Create(_name)
        Dim saved As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The culture is set to de-DE before WriteError. Afterwards it must still be de-DE, so
        ' WriteError restores any culture it changes.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' The label depends on the exception type: IOException gives "IO Error",
            ' InvalidOperationException gives "VB Error" and SqlCeException gives "SQL Error". The
            ' extra information is written as well.
            Log.WriteError(New InvalidOperationException("outer failure", New IOException("inner failure")), "more information")
            Assert.Equal("de-DE", Thread.CurrentThread.CurrentCulture.Name)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        Log.WriteError(New System.Data.SqlServerCe.SqlCeException("query failed"))

        Dim text As String = _Text()
        ' InRange from 0 up to the outer message's index checks both that the inner text exists
        ' and that it comes first.
        Assert.InRange(text.IndexOf("IO Error: inner failure"), 0, text.IndexOf("VB Error: outer failure"))
        Assert.Contains("   Error Type: InvalidOperationException" & Environment.NewLine, text)
        Assert.Contains("more information", text)
        Assert.Contains("SQL Error: query failed", text)
    End Sub

    <Fact>
    Public Sub WriterBeforeCreateThrows()
        ' A fresh application domain holds a Log that was never created.
        Dim domain As AppDomain = AppDomain.CreateDomain("fresh", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' DoCallBack runs the writer in the fresh domain, where Log's shared state has never
            ' been created, so WriteInfo throws. ThrowsAny accepts any exception type; only the
            ' message is fixed.
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() domain.DoCallBack(AddressOf _WriteInfoBeforeCreate))
            Assert.Equal("Zalrilia.Tools.Log.Create must be called first.", ex.Message)
        Finally
            ' The domain is unloaded in Finally so it does not outlive the test.
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' The method is Shared, so the delegate passed to DoCallBack carries no instance of the test
    ''' class into the other domain.
    ''' </summary>
    Private Shared Sub _WriteInfoBeforeCreate()
        Log.WriteInfo("early", "too early")
    End Sub

    <Fact>
    Public Sub CopyToDesktopCopiesTheTextLog()
        Log.Create(_name)
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        ' The desktop folder may not exist for the account running the tests. The made flag
        ' records whether the test created it, so that only then is the folder deleted.
        Dim made As Boolean = Not Directory.Exists(desktop)
        Directory.CreateDirectory(desktop)
        Try
            Log.CopyToDesktop()
            ' The copy must keep the log's file name and be identical byte for byte.
            Assert.Equal(File.ReadAllBytes(_Path(_name & ".log")), File.ReadAllBytes(Path.Combine(desktop, _name & ".log")))
        Finally
            File.Delete(Path.Combine(desktop, _name & ".log"))
            If made Then Directory.Delete(desktop)
        End Try
    End Sub

End Class
