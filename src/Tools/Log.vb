' Keeps an application log as two files in the data directory, a plain-text file and an XML file,
' plus an XSL stylesheet that renders the XML as an HTML page. Create must run first: it builds
' the three paths from the product name and resets either log when it is missing, unreadable, over
' three weeks old or from another program version. It then writes the stylesheet when it is
' missing or the XML log was just reset. The public entry methods such as WriteError, WriteInfo
' and Trace write each entry to both files, appending a line to the text file and loading,
' extending and resaving the whole XML document. Shared fields hold the paths, the debug flag read
' at Create and an error flag that error writes set.
Imports System.IO
Imports System.Globalization

Namespace Tools
    Public Class Log

#Region " CLASS MEMBERS "
#Region " FIELDS "
        ''' <summary>
        ''' Set once Create has finished; the writers that check it throw until then, because the
        ''' path fields below are filled only by Create.
        ''' </summary>
        Private Shared _created As Boolean
        ''' <summary>
        ''' Set by Errors and by WriteError and never cleared here, so it tells whether any error
        ''' was logged since the program started.
        ''' </summary>
        Private Shared _errorOccurred As Boolean = False
        ''' <summary>
        ''' Bare file names and full paths, all filled by Create from the product name; for product
        ''' "Demo" the names are Demo.log, DemoLog.xml and DemoLog.xsl.
        ''' </summary>
        Private Shared _textFileName As String
        Private Shared _textFilePathName As String
        Private Shared _xmlFileName As String
        Private Shared _xmlFilePathName As String
        ''' <summary>
        ''' Only the bare name goes into the XML header's stylesheet link, a relative reference, so
        ''' the stylesheet has to sit in the same folder as the XML log.
        ''' </summary>
        Private Shared _xslFileName As String
        Private Shared _xslFilePathName As String

        ''' <summary>
        ''' Copied from Application.IsDebugging in Create; Events and Trace write only while it is
        ''' set, except when Trace is forced.
        ''' </summary>
        Private Shared _debug As Boolean
        Private Shared _traceString As String
        Private Shared _errorEventShownIs As Boolean
#End Region

#Region " PROPERTIES "
        Public Shared ReadOnly Property ErrorOccurred As Boolean
            Get
                Return _errorOccurred
            End Get
        End Property
        Public Shared ReadOnly Property Created As Boolean
            Get
                Return _created
            End Get
        End Property
#End Region

#Region " FUNCTIONS "
        ''' <summary>
        ''' Decides whether a log file must be started over and, if so, rewrites it with a fresh
        ''' header; returns True when it did. A file is reset when it does not exist, is more than
        ''' 504 hours old by creation time, has an empty or unreadable first line, or lacks the
        ''' expected format marker or the current version string.
        ''' </summary>
        Private Shared Function _CheckLogFile(ByVal filename As String,
                                              ByVal logType As LogType) As Boolean

            Dim createIt As Boolean

            ' Determine if the log file needs to be reset
            If Not File.Exists(filename) Then
                createIt = True

            Else
                ' Reset log if file time is over 3 weeks (504 hours)
                createIt = DateDiff(DateInterval.Hour, File.GetCreationTime(filename), Now) > (3 * 7 * 24)

                If Not createIt Then
                    Dim versionLine As String = ""
                    ' An empty file makes ReadLine return Nothing, so Trim throws and the catch
                    ' treats it like an unreadable or locked file: the log is reset.
                    Try
                        Using sr As TextReader = File.OpenText(filename)
                            versionLine = sr.ReadLine.Trim
                        End Using
                        ' Determine if empty file 
                        createIt = String.IsNullOrEmpty(versionLine)
                    Catch ex As Exception
                        createIt = True
                    End Try

                    If Not createIt Then
                        Select Case logType
                            ' The text header is "LogFile Version: " plus the version, so
                            ' splitting at the colon and trimming yields the version; for "LogFile
                            ' Version: 2.5.10.0007" the second piece is "2.5.10.0007", which is
                            ' compared with GetApplicationVersionString.
                            Case LogType.PlainText
                                ' Determine if Plain text is current
                                If Not createIt AndAlso versionLine.StartsWith("LogFile Version", StringComparison.InvariantCulture) Then
                                    createIt = False
                                Else
                                    createIt = True
                                End If
                                ' Determine if version is current
                                If Not createIt AndAlso versionLine.Split(":")(1).Trim = GetApplicationVersionString() Then
                                    createIt = False
                                Else
                                    createIt = True
                                End If

                            ' The XML file's first line must be the declaration; the version then
                            ' comes from the version attribute of the first log element, which is
                            ' the root written further down.
                            Case LogType.Xml
                                ' Determine if XML is current
                                If Not createIt AndAlso versionLine.StartsWith("<?xml version=", StringComparison.InvariantCulture) Then
                                    createIt = False
                                Else
                                    createIt = True
                                End If

                                ' Determine if version is current
                                If Not createIt Then
                                    Using reader As New System.Xml.XmlTextReader(filename)
                                        With reader
                                            ' With no resolver the reader fetches no external DTD
                                            ' or entity while it looks for the attribute.
                                            .XmlResolver = Nothing
                                            .WhitespaceHandling = Xml.WhitespaceHandling.None
                                            ' Skips the declaration and the stylesheet instruction
                                            ' and stops on the root element, whose version
                                            ' attribute is read next.
                                            .ReadToFollowing("log")

                                            versionLine = .GetAttribute("version").Trim
                                        End With
                                    End Using

                                    ' Any difference, older or newer, resets the file.
                                    createIt = (versionLine <> GetApplicationVersionString())
                                End If
                        End Select
                    End If
                End If
            End If

            If createIt Then
                ' File.CreateText truncates an existing file, so every old entry is dropped on
                ' reset.
                Using sw As StreamWriter = File.CreateText(filename)
                    Select Case logType
                        Case LogType.PlainText
                            ' The version line has to stay first and in this form, because the
                            ' check above parses it back on the next start.
                            sw.WriteLine("LogFile Version: " & GetApplicationVersionString() & Environment.NewLine)
                            sw.Write(WriteSystemInformation(False))

                        Case LogType.Xml
                            ' The root log element carries the version attribute the check above
                            ' reads, and later writers append entries as children of this root,
                            ' which the stylesheet selects as log/info and log/error.
                            Dim xmlText = "<?xml version=""1.0""?>" & Environment.NewLine &
                            "<?xml-stylesheet type=""text/xsl"" href=""" & _xslFileName & """?>" & Environment.NewLine &
                            "<log program=""" & My.Application.Info.ProductName & """ version=""" & GetApplicationVersionString() & """>" & Environment.NewLine &
                            "<header>" & Environment.NewLine &
                            "<program>" & My.Application.Info.ProductName & "</program><version>" & GetApplicationVersionString() & "</version>" & Environment.NewLine &
                            "</header>" & Environment.NewLine &
                            "<systemdata>" & Environment.NewLine &
                            WriteSystemInformation(True) &
                            "</systemdata>" & Environment.NewLine &
                            "</log>"

                            sw.WriteLine(xmlText)

                    End Select
                End Using
                ' A truncated file keeps its old creation time, which the age check above reads.
                File.SetCreationTime(filename, Now)
            End If

            ' Create uses this result only for the XML file, to decide whether to rewrite the
            ' stylesheet.
            Return createIt

        End Function

        Private Shared Function GetApplicationVersionString() As String
            Return My.Application.Info.Version.Major.ToString & "." &
                   My.Application.Info.Version.Minor.ToString & "." &
                   My.Application.Info.Version.Build.ToString & "." &
                 My.Application.Info.Version.MinorRevision.ToString("0000")
        End Function

        ''' <summary>
        ''' Concatenates the system dumps. For XML, each non-blank line becomes one
        ''' &lt;item&gt;&lt;value&gt; element with its text escaped, which the stylesheet lists under
        ''' log/systemdata/item.
        ''' </summary>
        Private Shared Function WriteSystemInformation(ByVal forXMLfile As Boolean) As String
            ' Add system information
            Dim operatingSystem As New Zalrilia.SystemInfo.OperatingSystem
            Dim processor As Zalrilia.SystemInfo.Processor
            Dim software As Zalrilia.SystemInfo.Software
            Dim video As Zalrilia.SystemInfo.Video
            Dim systemText As String

            ' The four dumps are joined in a fixed order, operating system, processor, software,
            ' video, each exactly as its TextDump returns it.
            systemText = operatingSystem.TextDump
            processor = New Zalrilia.SystemInfo.Processor
            systemText &= processor.TextDump
            software = New Zalrilia.SystemInfo.Software
            systemText &= software.TextDump
            video = New Zalrilia.SystemInfo.Video
            systemText &= video.TextDump

            If forXMLfile Then
                Dim items = ""
                ' Splitting on CR and LF takes CRLF and LF line ends alike; the empty pieces
                ' between CR and LF are skipped. For example "A\r\nB" gives two items, "A" and "B".
                For Each line In systemText.Split(Chr(13), Chr(10))
                    If Not String.IsNullOrEmpty(line.Trim) Then
                        items &= "<item><value>" & System.Security.SecurityElement.Escape(line.Trim) & "</value></item>" & Environment.NewLine
                    End If
                    ' Reassigned on each pass; after the loop the text holds only the item
                    ' elements, so the XML header gets no raw dump text.
                    systemText = items
                Next
            End If

            Return systemText
        End Function
#End Region

#Region " SHARED SUBROUTINES "
#Region " CREATE "
        ''' <summary>
        ''' Uses the product name with spaces removed, so a product named "My Tool" logs to
        ''' MyTool.log.
        ''' </summary>
        Public Shared Sub Create()
            Create(My.Application.Info.ProductName.Replace(" ", String.Empty))
        End Sub
        ''' <summary>
        ''' Fills the path fields, resets the text and XML logs as needed, and writes the XSL only
        ''' when it is missing or the XML log was just reset, since a freshly written XML header
        ''' links to it by name. Calling it again, for example with another product name, repoints
        ''' all writers.
        ''' </summary>
        Public Shared Sub Create(ByVal productName As String)

            Dim xslReCreate As Boolean
            ' XHTML is the default namespace of the output page and the XSL namespace marks the
            ' instructions; each name below pairs an element or attribute with one of these or
            ' with no namespace.
            Dim ns As XNamespace = "http://www.w3.org/1999/xhtml"
            Dim nsXsl As XNamespace = "http://www.w3.org/1999/XSL/Transform"
            Dim nsXmlns As XNamespace = XNamespace.Xmlns
            Dim nsNothing As XNamespace = XNamespace.None
            Dim nameHtml As XName = ns.GetName("html")
            Dim nameVersion As XName = nsXsl.GetName("version")
            ' xmlns:xsl declares the xsl prefix for the XSL namespace, and the unqualified xmlns
            ' attribute makes XHTML the default namespace of the page.
            Dim nameXsl As XName = nsXmlns.GetName("xsl")
            Dim nameXmlns As XName = nsNothing.GetName("xmlns")
            Dim nameBody As XName = ns.GetName("body")
            Dim nameStyle As XName = nsNothing.GetName("style")
            Dim nameForeach As XName = nsXsl.GetName("for-each")
            Dim nameSelect As XName = nsNothing.GetName("select")
            Dim nameDiv As XName = ns.GetName("div")
            Dim nameValue As XName = nsXsl.GetName("value-of")
            Dim nameSpan As XName = ns.GetName("span")
            Dim namePre As XName = ns.GetName("pre")

            ' Paths are joined with a backslash after the data directory.
            _textFileName = productName & ".log"
            _textFilePathName = Application.DataDirectory() & "\" & _textFileName
            _xmlFileName = productName & "Log.xml"
            _xmlFilePathName = Application.DataDirectory() & "\" & _xmlFileName
            _xslFileName = productName & "Log.xsl"
            _xslFilePathName = Application.DataDirectory() & "\" & _xslFileName
            _errorEventShownIs = True
            _debug = Application.IsDebugging

            ' The text log is checked first and its result is ignored; only the XML result decides
            ' about the stylesheet.
            _CheckLogFile(_textFilePathName, LogType.PlainText)
            ' _xslFileName is already set above, which matters because a reset XML header embeds
            ' it in the stylesheet link.
            xslReCreate = _CheckLogFile(_xmlFilePathName, LogType.Xml)

            If Not File.Exists(_xslFilePathName) OrElse xslReCreate Then
                Dim xsl As New XDocument(New XDeclaration("1.0", Nothing, Nothing))

                With xsl
                    ' Define the document
                    Dim html = New XElement(nameHtml)
                    ' xsl:version on the literal html element makes the whole document a
                    ' simplified XSLT 1.0 stylesheet whose template is applied at the document
                    ' root, so the select paths below start at log.
                    html.Add(New XAttribute(nameVersion, "1.0"))
                    html.Add(New XAttribute(nameXsl, nsXsl.NamespaceName))
                    html.Add(New XAttribute(nameXmlns, ns.NamespaceName))

                    With html
                        Dim body = New XElement(nameBody)
                        body.Add(New XAttribute(nameStyle, "font-family:Arial;font-size:12pt;background-color:#EEEEEE"))

                        With body
                            ' Add the header
                            Dim header = New XElement(nameForeach)
                            ' Header block: program name and version from log/header, shown as one
                            ' bold bar.
                            header.Add(New XAttribute(nameSelect, "log/header"))

                            Dim program = New XElement(nameDiv)
                            program.Add(New XAttribute(nameStyle, "background-color:black;color:white;font-size:16pt;font-weight:bold"))
                            With program
                                program.Add(New XElement(nameValue, New XAttribute(nameSelect, "program")))
                                program.Add(", Version: ")
                                program.Add(New XElement(nameValue, New XAttribute(nameSelect, "version")))
                            End With
                            header.Add(program)
                            body.Add(header)

                            ' Add the system Information
                            Dim system = New XElement(nameForeach)
                            ' One div per systemdata item, showing the value text that
                            ' WriteSystemInformation wrote.
                            system.Add(New XAttribute(nameSelect, "log/systemdata/item"))

                            Dim dataItem = New XElement(nameDiv)
                            dataItem.Add(New XAttribute(nameStyle, "margin-left:20px;font-size:10pt"))
                            With dataItem
                                dataItem.Add(New XElement(nameValue, New XAttribute(nameSelect, "value")))
                            End With
                            system.Add(dataItem)
                            body.Add(system)

                            ' Add the info entries
                            Dim info = New XElement(nameForeach)
                            ' Info entries get a loop of their own and error entries the next one,
                            ' so the page shows all info entries before all errors rather than in
                            ' time order.
                            info.Add(New XAttribute(nameSelect, "log/info"))

                            Dim infoHeader = New XElement(nameDiv)
                            infoHeader.Add(New XAttribute(nameStyle, "background-color:teal;color:white;padding:4px;margin-top:1em"))

                            With infoHeader
                                infoHeader.Add(New XElement(nameSpan, New XAttribute(nameStyle, "font-weight:bold"),
                                                            New XElement(nameValue, New XAttribute(nameSelect, "type"))))
                                infoHeader.Add(" - ")
                                ' date/local and date/utc match the date element that WriteElement
                                ' and _WriteExceptionXml put into each entry.
                                infoHeader.Add(New XElement(nameValue, New XAttribute(nameSelect, "date/local")))
                                infoHeader.Add(" (UTC: ")
                                infoHeader.Add(New XElement(nameValue, New XAttribute(nameSelect, "date/utc")))
                                infoHeader.Add(")" & vbLf & "                                        ")
                            End With
                            info.Add(infoHeader)

                            Dim infoData = New XElement(nameDiv)
                            infoData.Add(New XAttribute(nameStyle, "margin-left:20px;margin-bottom:1em;font-size:10pt"))
                            With infoData
                                infoData.Add(New XElement(nameValue, New XAttribute(nameSelect, "message")))
                            End With
                            info.Add(infoData)

                            body.Add(info)

                            ' Add the error entries
                            Dim errors = New XElement(nameForeach)
                            ' Error entries also show moreInformation and, in a pre block that
                            ' keeps line breaks, the stack; entries written by WriteElement have
                            ' no such children, so those divs render empty for them.
                            errors.Add(New XAttribute(nameSelect, "log/error"))

                            Dim errorHeader = New XElement(nameDiv)
                            errorHeader.Add(New XAttribute(nameStyle, "background-color:teal;color:white;padding:4px;margin-top:1em"))

                            With errorHeader
                                errorHeader.Add(New XElement(nameSpan, New XAttribute(nameStyle, "font-weight:bold"),
                                                             New XElement(nameValue, New XAttribute(nameSelect, "type"))))
                                errorHeader.Add(" - ")
                                errorHeader.Add(New XElement(nameValue, New XAttribute(nameSelect, "date/local")))
                                errorHeader.Add(" (UTC: ")
                                errorHeader.Add(New XElement(nameValue, New XAttribute(nameSelect, "date/utc")))
                                errorHeader.Add(")" & vbLf & "                                        ")
                            End With
                            errors.Add(errorHeader)

                            Dim errorData = New XElement(nameDiv)
                            errorData.Add(New XAttribute(nameStyle, "margin-left:20px;margin-bottom:1em;font-size:10pt"))
                            With errorData
                                errorData.Add(New XElement(nameValue, New XAttribute(nameSelect, "message")))
                            End With
                            errors.Add(errorData)

                            Dim errorMoreInformation = New XElement(nameDiv)
                            errorMoreInformation.Add(New XAttribute(nameStyle, "margin-left:20px;margin-bottom:1em;font-size:10pt"))
                            With errorMoreInformation
                                errorMoreInformation.Add(New XElement(nameValue, New XAttribute(nameSelect, "moreInformation")))
                            End With
                            errors.Add(errorMoreInformation)

                            Dim errorValue = New XElement(nameDiv)
                            errorValue.Add(New XAttribute(nameStyle, "margin-left:30px;margin-bottom:1em;font-size:9pt"))
                            With errorValue
                                errorValue.Add(New XElement(namePre,
                                                            New XElement(nameValue, New XAttribute(nameSelect, "stack"))))
                            End With
                            errors.Add(errorValue)

                            body.Add(errors)
                        End With
                        html.Add(body)
                    End With
                    .Add(html)
                End With

                ' Save overwrites any older stylesheet at the same path.
                xsl.Save(_xslFilePathName)
            End If

            ' Set only after both logs and the stylesheet are in place; if a step above throws,
            ' the flag keeps its previous value.
            _created = True

        End Sub
#End Region

#Region " ERRORS "
        ''' <summary>
        ''' Writes the description as an error entry of type "debug" to both logs; the ByRef
        ''' argument is only read.
        ''' </summary>
        Public Shared Sub Errors(ByRef description As String)

            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")
            _errorOccurred = True

            ' Text first, then XML; only the text line gets the "Error: " prefix.
            WriteLine("Error: " & description)
            WriteElement("error", "debug", "message", description)

        End Sub
#End Region

#Region " EVENTS "
        ''' <summary>
        ''' The only instance member; it writes only while the debug flag captured at Create is set,
        ''' as an info entry of type "event".
        ''' </summary>
        Public Sub Events(ByRef eventDescription As String,
                          Optional ByVal isDebugMessage As Boolean = False)

            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")

            If _debug Then
                WriteLine("LogEvent: " & eventDescription)
                WriteElement("info", "event", "message", eventDescription)
            End If

        End Sub
#End Region

#Region " READ "
        ''' <summary>
        ''' Returns the whole log file as raw bytes; before Create the path is Nothing and
        ''' File.ReadAllBytes throws.
        ''' </summary>
        Public Shared Function ReadAllBytesXML() As Byte()
            Return File.ReadAllBytes(_xmlFilePathName)
        End Function
        Public Shared Function ReadAllBytesText() As Byte()
            Return File.ReadAllBytes(_textFilePathName)
        End Function

#End Region

#Region " TRACE "
        ''' <summary>
        ''' Writes only when the debug flag is set or forceMessageWrite is True; the text line is
        ''' prefixed "LogTrack: " and the XML entry is an info element of type "trace".
        ''' </summary>
        Public Shared Sub Trace(ByRef eventDescription As String,
                                Optional ByVal forceMessageWrite As Boolean = False)
            If _debug OrElse forceMessageWrite Then
                WriteLine("LogTrack: " & eventDescription)
                WriteElement("info", "trace", "message", eventDescription)
            End If

        End Sub
#End Region

#Region " WRITE "
        ''' <summary>
        ''' Appends one entry under the root: elementName holds a date with local and UTC times, a
        ''' type child and one child named innerTagName. The whole file is loaded and saved on each
        ''' call, so the cost grows with the log until the next reset. Times use DateTime.ToString
        ''' in the current culture, unlike exception entries, which WriteError writes under the
        ''' invariant culture.
        ''' </summary>
        Public Shared Sub WriteElement(ByVal elementName As String,
                                       ByVal typeTagValue As String,
                                       ByVal innerTagName As String,
                                       ByVal innerTagValue As String)
            Dim xml = XDocument.Load(_xmlFilePathName)

            Dim date_value = New XElement("date", New XElement("local", DateTime.Now.ToString), New XElement("utc", DateTime.UtcNow.ToString))
            Dim entryRecord = New XElement(elementName, date_value, New XElement("type", typeTagValue), New XElement(innerTagName, innerTagValue))

            xml.Root.Add(entryRecord)
            xml.Save(_xmlFilePathName)

        End Sub
        ''' <summary>
        ''' Adds a newline only when the text lacks one, so "abc" becomes one line and "abc"
        ''' followed by NewLine is not doubled. Encoding.ASCII writes each non-ASCII character as
        ''' "?", so "é" appears as "?"; AppendAllText creates the file when it is missing.
        ''' </summary>
        Public Shared Sub WriteLine(ByVal text As String)

            If Not text.EndsWith(Environment.NewLine, StringComparison.InvariantCulture) Then
                text &= Environment.NewLine
            End If

            File.AppendAllText(_textFilePathName, text, System.Text.Encoding.ASCII)

        End Sub

        ''' <summary>
        ''' Overload for inner exceptions, which carry no extra information.
        ''' </summary>
        Private Shared Sub _WriteExceptionText(ByVal ex As Exception)
            _WriteExceptionText(ex, "")
        End Sub
        ''' <summary>
        ''' Writes inner exceptions first by recursion, so for A wrapping B wrapping C the text log
        ''' gets C, then B, then A; only A, the outermost, gets moreInformation. SqlCe and IO
        ''' exceptions, including IOException subclasses such as FileNotFoundException, get their
        ''' own prefix and show Source; others show the type name instead.
        ''' </summary>
        Private Shared Sub _WriteExceptionText(ByVal ex As Exception,
                                        ByVal moreInformation As String)

            If ex.InnerException IsNot Nothing Then
                ' Write earlier exceptions first
                _WriteExceptionText(ex.InnerException)
            End If

            Dim error_output As String
            If TypeOf ex Is System.Data.SqlServerCe.SqlCeException Then
                Dim sqlex As System.Data.SqlServerCe.SqlCeException = CType(ex, System.Data.SqlServerCe.SqlCeException)
                error_output = "SQL Error: " & sqlex.Message & Environment.NewLine &
                               "    Source: " & sqlex.Source & Environment.NewLine &
                               "    Stack Trace: " & sqlex.StackTrace

            ElseIf TypeOf ex Is System.IO.IOException Then
                Dim ioex As System.IO.IOException = CType(ex, System.IO.IOException)
                error_output = "IO Error: " & ioex.Message & Environment.NewLine &
                               "   Source: " & ioex.Source & Environment.NewLine &
                               "   Stack Trace: " & ioex.StackTrace

            Else
                error_output = "VB Error: " & ex.Message & Environment.NewLine &
                               "   Error Type: " & TypeName(ex) & Environment.NewLine &
                               "   Stack Trace: " & ex.StackTrace

            End If

            If Not String.IsNullOrEmpty(moreInformation) Then
                error_output &= Environment.NewLine & moreInformation
            End If

            WriteLine(error_output)

        End Sub

        ''' <summary>
        ''' Overload for inner exceptions, which carry no extra information.
        ''' </summary>
        Private Shared Sub _WriteExceptionXml(ByVal ex As Exception)
            _WriteExceptionXml(ex, "")
        End Sub
        ''' <summary>
        ''' Same innermost-first order as the text version; each level loads, extends and saves the
        ''' file again, so an exception chain three deep costs three full rewrites. The type,
        ''' message, moreInformation and stack children are the ones the stylesheet's error block
        ''' shows.
        ''' </summary>
        Private Shared Sub _WriteExceptionXml(ByVal ex As Exception,
                                        ByVal moreInformation As String)
            Const ERROR_TAG As String = "error"

            If ex.InnerException IsNot Nothing Then
                _WriteExceptionXml(ex.InnerException)
            End If

            Dim error_data = New XElement(ERROR_TAG, New XElement("date", New XElement("local", DateTime.Now.ToString), New XElement("utc", DateTime.UtcNow.ToString)),
                                          New XElement("type", TypeName(ex)),
                                          New XElement("message", ex.Message),
                                          New XElement("datasource", ex.Source),
                                          New XElement("moreInformation", moreInformation),
                                          New XElement("stack", ex.StackTrace))
            Dim xml As XDocument = XDocument.Load(_xmlFilePathName)
            xml.Root.Add(error_data)
            xml.Save(_xmlFilePathName)

        End Sub

        Public Shared Sub WriteError(ByVal ex As Exception)
            WriteError(ex, "")
        End Sub
        ''' <summary>
        ''' Writes ex and its inner exceptions to both logs, XML first, under the invariant culture;
        ''' the Finally restores the caller's culture even when a write throws, so the thread is not
        ''' left in the invariant culture.
        ''' </summary>
        Public Shared Sub WriteError(ByVal ex As Exception,
                                     ByVal moreInformation As String)

            Dim savedCurrentCulture As CultureInfo ' used to preserve current culture setting
            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")

            _errorOccurred = True
            _traceString = String.Empty

            ' Turn off any locale-specific culture settings while writing the exception information;
            ' this is to ensure that numbers will be written out with a period for the decimal point, e.g.
            Dim th As Threading.Thread = Threading.Thread.CurrentThread
            savedCurrentCulture = th.CurrentCulture
            Try
                th.CurrentCulture = CultureInfo.InvariantCulture
                _WriteExceptionXml(ex, moreInformation)
                _WriteExceptionText(ex, moreInformation)
            Finally
                th.CurrentCulture = savedCurrentCulture
            End Try

        End Sub

        ''' <summary>
        ''' Writes one error entry from plain strings; errorType becomes the type child that heads
        ''' the entry on the page.
        ''' </summary>
        Public Shared Sub WriteError(ByVal errorType As String,
                                     ByVal message As String)

            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")

            _errorOccurred = True

            WriteLine("Error: " & message)
            WriteElement("error", errorType, "message", message)

        End Sub
        ''' <summary>
        ''' Writes unconditionally, unlike Events; the XML record is an error element of type
        ''' "event", so the page lists it among the errors, and it does not set ErrorOccurred.
        ''' </summary>
        Public Shared Sub WriteEvent(ByRef message As String)

            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")

            WriteLine("LogEvent: " & message)
            WriteElement("error", "event", "message", message)

        End Sub
        ''' <summary>
        ''' Writes an info entry whose type is the caller's infoType; the text line carries the same
        ''' "LogEvent: " prefix as events.
        ''' </summary>
        Public Shared Sub WriteInfo(ByVal infoType As String,
                                    ByVal message As String)

            If Not _created Then Throw New Exception("Zalrilia.Tools.Log.Create must be called first.")

            WriteLine("LogEvent: " & message)
            WriteElement("info", infoType, "message", message)

        End Sub

#End Region

#Region " COPY TO DESKTOP "
        ''' <summary>
        ''' Each listed file in the data directory that exists is copied to the desktop under the
        ''' same name, overwriting an earlier copy; the list holds the text log only.
        ''' </summary>
        Public Shared Sub CopyToDesktop()
            ' Copy the log files to the desktop
            Dim logArray As String() = {_textFileName}
            For Each f In logArray
                If File.Exists(Application.DataDirectory & "\" & f) Then
                    File.Copy(Application.DataDirectory & "\" & f,
                              Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & f, True)
                End If
            Next
        End Sub
#End Region
#End Region

#End Region

    End Class


End Namespace
