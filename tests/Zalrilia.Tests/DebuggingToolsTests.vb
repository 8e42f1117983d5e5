Imports Zalrilia.Tools

Public Class DebuggingToolsTests

    <Fact>
    Public Sub BenchmarkerReportsNestedSectionsAndSessions()
        Dim messages As New List(Of String)
        ' WriteMessageAction receives each report, so the test collects the messages in a list
        ' instead of relying on the benchmarker's default output.
        Dim benchmarker As New Benchmarker() With {.WriteMessageAction = Sub(message) messages.Add(message)}

        ' Start inside an open section nests the names, so the report from Stop is labelled "outer
        ' : inner". StopSession reports only the session line. The "left open" section adds no
        ' message, so exactly two messages are expected.
        benchmarker.Start("outer")
        benchmarker.Start("inner")
        benchmarker.Stop()
        benchmarker.StartSession("session")
        benchmarker.Start("left open")
        benchmarker.StopSession()

        Assert.Equal(2, messages.Count)
        Assert.Matches("^outer : inner : Seconds=\d", messages(0))
        Assert.Matches("^session : Seconds=\d", messages(1))
    End Sub

    <Fact>
    Public Sub BenchmarkStopPrintsItsTextWithElapsedTime()
        Dim output As New IO.StringWriter()
        Dim listener As New TextWriterTraceListener(output)
        ' Benchmark.Stop writes its text through Trace, so a listener over a StringWriter captures
        ' it. The listener is removed in Finally so that later trace output does not reach it.
        Trace.Listeners.Add(listener)
        Try
            Benchmark.Start(False)
            ' Stop returns the elapsed TimeSpan, which cannot be negative. Only the overload given
            ' a label writes "loading : Seconds=..."; the text is checked after the listener has
            ' been flushed.
            Assert.True(Benchmark.Stop("loading") >= TimeSpan.Zero)
            Benchmark.Start(False)
            Assert.True(Benchmark.Stop() >= TimeSpan.Zero)
        Finally
            listener.Flush()
            Trace.Listeners.Remove(listener)
        End Try
        Assert.Matches("loading : Seconds=\d", output.ToString())
    End Sub

    <Fact>
    Public Sub AnalyzerFormatsBitsAndHex()
        ' GetBitString writes the least significant bit first. 1 (00000001) becomes "10000000".
        ' With True, 6 (00000110) reverses to "01100000" and is split into nibbles, each preceded
        ' by a space.
        Assert.Equal("10000000", Analyzer.GetBitString({1}))
        Assert.Equal(" 0110 0000", Analyzer.GetBitString({6}, True))
        ' Integers are padded to eight hex digits. Double shows its 64-bit IEEE 754 pattern, where
        ' 1.0 is 0x3FF0000000000000, and Single shows its 32-bit pattern, 0x3F800000.
        Assert.Equal("0x000000FF", Analyzer.GetHexString(255))
        Assert.Equal("0x3FF0000000000000", Analyzer.GetHexString(1.0))
        Assert.Equal("0x3F800000", Analyzer.GetHexString(1.0F))
        ' By default a byte array is listed in order inside braces. With False the bytes form one
        ' number whose last byte is most significant, so {01,AB} gives 0xAB01. An empty array
        ' gives an empty string.
        Assert.Equal("{01,AB}", Analyzer.GetHexString(New Byte() {&H1, &HAB}))
        Assert.Equal("0xAB01", Analyzer.GetHexString(New Byte() {&H1, &HAB}, False))
        Assert.Equal("", Analyzer.GetHexString(New Byte() {}, True))
    End Sub

    <Fact>
    Public Sub DebugMessageCreatedCarriesSenderAndMessage()
        Dim received As DebugMessageEventArgs = Nothing
        Dim receivedSender As Object = Nothing
        ' The handler is kept in a variable so that the same delegate can be removed in Finally.
        ' DebugMessageCreated is a shared event, so a handler left attached would still run during
        ' later tests.
        Dim handler As Analyzer.DebugMessageCreatedEventHandler = Sub(sender, e)
                                                                      receivedSender = sender
                                                                      received = e
                                                                  End Sub
        AddHandler Analyzer.DebugMessageCreated, handler
        Try
            Analyzer.OnDebugMessageCreated(Me, "hello")
        Finally
            RemoveHandler Analyzer.DebugMessageCreated, handler
        End Try
        Assert.Same(Me, receivedSender)
        Assert.Equal("hello", received.Message)
    End Sub

End Class
