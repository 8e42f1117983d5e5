Namespace Tools

    ''' <summary>
    ''' This class is obsolete and will be replaced with Benchmarker in the future. Allows for quick benchmarking of methods. This class should only be used during debugging to help determine the direct cost of a method.
    ''' </summary>
    Public Class Benchmark
        ''' <summary>
        ''' Starts a new Benchmark. Must be called before Benchmark.Stop(). Only starts if the debugger is attached.
        ''' </summary>
        Public Shared Sub Start()
            Start(True)
        End Sub

        ''' <summary>
        ''' Starts a new Benchmark. Must be called before Benchmark.Stop(). Only starts if the debugger is attached.
        ''' </summary>
        Public Shared Sub Start(ByVal onlyDebugging As Boolean)
            ' The flag is stored even when no stopwatch starts, and Stop checks it again against
            ' the debugger.
            _isDebug = onlyDebugging

            If Diagnostics.Debugger.IsAttached OrElse Not _isDebug Then
                ' All callers share one stopwatch, so a second Start discards the first timing.
                _stopwatch = New Stopwatch
                _stopwatch.Start()
            End If
        End Sub

        ''' <summary>
        ''' Stops the Benchmark. Only stops if the debugger is attached.
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function [Stop]() As TimeSpan
            ' _isDebug is False before any Start, so Stop without a Start throws here. When this
            ' check fails, the function returns TimeSpan.Zero.
            If Diagnostics.Debugger.IsAttached OrElse Not _isDebug Then
                If _stopwatch Is Nothing Then
                    Throw New InvalidOperationException("Benchmark.Start() must be called before Stop().")
                End If

                _stopwatch.Stop()
                Return _stopwatch.Elapsed
            End If
        End Function

        ''' <summary>
        ''' Stops the Benchmark and returns the elapsed time. Only stops if the debugger is attached.
        ''' </summary>
        ''' <param name="text">Print message for elapsed time.</param>
        ''' <returns>TimeSpan of the Stopwatch elapsed time.</returns>
        Public Shared Function [Stop](ByVal text As String) As TimeSpan
            If Diagnostics.Debugger.IsAttached OrElse Not _isDebug Then
                If _stopwatch Is Nothing Then
                    Throw New InvalidOperationException("Benchmark.Start() must be called before Stop().")
                End If

                _stopwatch.Stop()
                Debug.WriteLine(text & " : Seconds=" & _stopwatch.Elapsed.TotalSeconds)
                Return _stopwatch.Elapsed
            End If
        End Function

        Private Shared _isDebug As Boolean
        Private Shared _stopwatch As Stopwatch
    End Class


    Public Class Benchmarker
        Public ReadOnly Property OnlyDebugging() As Boolean
            Get
                Return _onlyDebugging
            End Get
        End Property

        Public Sub New()
            ' The parameterless constructor times even without a debugger, unlike
            ' Benchmark.Start().
            Me.New(False)
        End Sub

        Public Sub New(ByVal onlyDebugging As Boolean)
            _onlyDebugging = onlyDebugging
        End Sub

        ''' <summary>
        ''' The innermost open section is on top, and Stop always closes that one.
        ''' </summary>
        Private _nodes As New Stack(Of BenchmarkNode)
        Private _onlyDebugging As Boolean

#Region "WriteMessageAction"
        ''' <summary>
        ''' Gets or sets the <see cref="Action(Of String)"/> to invoke when a Stop() is called.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property WriteMessageAction() As Action(Of String)
            Get
                Return _WriteMessageAction
            End Get
            Set(ByVal value As Action(Of String))
                _WriteMessageAction = value
            End Set
        End Property
        Private _WriteMessageAction As Action(Of String)
#End Region

        Public Sub Start(ByVal message As String)
            ' A skipped Start pushes nothing, so the matching Stop must run under the same
            ' debugger state for the stack to stay balanced.
            If OnlyDebugging AndAlso Not Debugger.IsAttached Then Exit Sub

            _nodes.Push(New BenchmarkNode() With {
                .Message = message,
                .Stopwatch = Stopwatch.StartNew()})
        End Sub

        Public Sub StartSession(ByVal sessionMessage As String)
            ' Clearing drops sections left open earlier, so they do not prefix this session's
            ' messages.
            _nodes.Clear()
            Start(sessionMessage)
        End Sub

        Public Sub [Stop]()
            If OnlyDebugging AndAlso Not Debugger.IsAttached Then Exit Sub

            ' Pop throws InvalidOperationException when no section is open.
            Dim node As BenchmarkNode = _nodes.Pop()
            node.Stopwatch.Stop()

            ' ToArray lists the remaining sections innermost first, and each one is prepended, so
            ' the outermost ends up first. Start("Load"), Start("Parse"), Stop gives "Load : Parse
            ' : Seconds=0.25". Null or empty messages are skipped.
            Dim bnodes As BenchmarkNode() = _nodes.ToArray()

            Dim stopwatchMessage As String = String.Empty

            If Not String.IsNullOrEmpty(node.Message) Then
                stopwatchMessage = node.Message
            End If

            For Each bnode As BenchmarkNode In bnodes
                If Not String.IsNullOrEmpty(bnode.Message) Then
                    stopwatchMessage = bnode.Message & " : " & stopwatchMessage
                End If
            Next

            ' TotalSeconds is a Double, so it is formatted in the current culture.
            stopwatchMessage += " : Seconds=" & node.Stopwatch.Elapsed.TotalSeconds

            ' With no action set, the message is built and dropped.
            If WriteMessageAction IsNot Nothing Then
                WriteMessageAction.Invoke(stopwatchMessage)
            End If
        End Sub

        ''' <summary>
        ''' This closes the current section and opens a sibling under the same parent.
        ''' </summary>
        Public Sub StopAndStartNext(ByVal nextStartMessage As String)
            Me.Stop()
            Start(nextStartMessage)
        End Sub

        Public Sub StopSession()
            ' Inner sections still open are discarded unreported. Only the outermost one reports,
            ' and its time covers the whole session.
            While _nodes.Count > 1
                _nodes.Pop()
            End While
            Me.Stop()
        End Sub

        Private Class BenchmarkNode
            Public Property Message() As String
                Get
                    Return _Message
                End Get
                Set(ByVal value As String)
                    _Message = value
                End Set
            End Property
            Private _Message As String

            Public Property Stopwatch() As Stopwatch
                Get
                    Return _Stopwatch
                End Get
                Set(ByVal value As Stopwatch)
                    _Stopwatch = value
                End Set
            End Property
            Private _Stopwatch As Stopwatch

        End Class
    End Class
End Namespace
