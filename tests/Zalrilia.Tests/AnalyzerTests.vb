Imports Zalrilia.Tools

Public Class AnalyzerTests
    Implements IDisposable

    ''' <summary>
    ''' Restores the Shared Analyzer settings that the tests change, so they do not carry over into
    ''' later tests. xUnit disposes the test class instance after each test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Analyzer.IncludeMethodStartsWith = Nothing
        Analyzer.CallStackDepth = 6
    End Sub

    Private Function TracedMethod(value As Integer) As String
        Return Analyzer.OutputMethodAndArgs()
    End Function

    Private Function OtherMethod() As String
        Return Analyzer.OutputMethodAndArgs()
    End Function

    <Fact>
    Public Sub TraceNamesCallerAndFilterSelectsIt()
        Analyzer.IncludeMethodStartsWith = {"Traced"}
        Analyzer.CallStackDepth = 1000

        ' The first line should name the traced method with its parameter names, and the next,
        ' tab-indented, should name its caller. OtherMethod's name lacks the "Traced" prefix, so
        ' its trace must come back empty.
        Dim lines As String() = TracedMethod(1).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("TracedMethod(value)", lines(0))
        Assert.Equal(vbTab & "TraceNamesCallerAndFilterSelectsIt()", lines(1))
        Assert.Equal("", OtherMethod())
    End Sub

    Private Sub PrintingMethod(first As String, second As String)
        Analyzer.PrintMethodsAndArgs("1")
    End Sub

    <Fact>
    Public Sub PrintMethodsAndArgsRaisesDebugMessage()
        Dim messages As New List(Of String)
        Dim handler As Analyzer.DebugMessageCreatedEventHandler = Sub(sender, e) messages.Add(e.Message)
        AddHandler Analyzer.DebugMessageCreated, handler
        Try
            PrintingMethod("a", "b")
        Finally
            RemoveHandler Analyzer.DebugMessageCreated, handler
        End Try
        ' The argument "1" is shown as first's value, while second, given none, appears by name
        ' only. Exactly one message must have been raised.
        Assert.StartsWith("PrintingMethod(first = 1, second)" & Environment.NewLine, Assert.Single(messages))
    End Sub

End Class
