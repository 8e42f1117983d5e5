Imports System.Reflection

Namespace Tools
    ''' <summary>
    ''' Contains the arguments for the Analyzer.DebugMessageCreated event.
    ''' </summary>
    Public Class DebugMessageEventArgs
        Inherits System.EventArgs

#Region "Message Property"
        ''' <summary>
        ''' Gets or sets the message.
        ''' </summary>
        ''' <value></value>
        ''' <returns>The message.</returns>
        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
            End Set
        End Property
        Private _message As String
#End Region

        ''' <summary>
        ''' Creates a new instance of a DebugMessageEventArgs object.
        ''' </summary>
        ''' <param name="message">The debug message.</param>
        Public Sub New(ByVal message As String)
            _message = message
        End Sub
    End Class


    ''' <summary>
    ''' Allows for the easy printing and debugging of messages.
    ''' </summary>
    Public Class Analyzer
        ''' <summary>
        ''' Creates the DebugMessageCreated event which's arguments is of the
        ''' type DebugMessageEventArgs. This can be used to help redirect the
        ''' debug messages to a central output.
        ''' </summary>
        Public Shared Event DebugMessageCreated(ByVal sender As Object, ByVal e As DebugMessageEventArgs)

#Region "CallStackDepth Property"
        ''' <summary>
        ''' Gets and sets the number of method calls to go back when printing
        ''' out the name of the method and its arguments. The default value
        ''' of this property is set to 6.
        ''' </summary>
        ''' <value></value>
        ''' <returns>The call stack depth.</returns>
        Public Shared Property CallStackDepth() As Integer
            Get
                Return _callStackDepth
            End Get
            Set(ByVal value As Integer)
                _callStackDepth = value
            End Set
        End Property
        ''' <summary>
        ''' Zero or a negative value leaves only the calling method's line, because no range is
        ''' enforced.
        ''' </summary>
        Private Shared _callStackDepth As Integer = 6
#End Region

#Region "Method Filters"
        ''' <summary>
        ''' Gets and sets the String Array of method startswith filters.  If not null,
        ''' only the methods that start with the strings in the String Array
        ''' will be printed.
        ''' </summary>
        ''' <value>A String Array</value>
        ''' <returns>A String Array</returns>
        Public Shared Property IncludeMethodStartsWith() As String()
            Get
                Return _includeMethodStartsWith
            End Get
            Set(ByVal value As String())
                _includeMethodStartsWith = value
            End Set
        End Property
        Private Shared _includeMethodStartsWith As String()

        ''' <summary>
        ''' Gets and sets the String Array of method end filters.  If not null,
        ''' only the methods that end with the strings in the String Array
        ''' will be printed.
        ''' </summary>
        ''' <value>A String Array</value>
        ''' <returns>A String Array</returns>
        Public Shared Property IncludeMethodEndsWith() As String()
            Get
                Return _includeMethodEndsWith
            End Get
            Set(ByVal value As String())
                _includeMethodEndsWith = value
            End Set
        End Property
        Private Shared _includeMethodEndsWith As String()
#End Region

        ''' <summary>
        ''' Debugging-only method used for specific functions.
        ''' </summary>
        Public Shared Sub CheckEntityCaller()
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Gets a string representation of a byte array. 
        ''' </summary>
        ''' <remarks>This does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="value">The byte array.</param>
        ''' <returns>A string representing the byte array.</returns>
        Public Shared Function GetBitString(ByVal value As Byte()) As String
            ' Without spacing the bits run together, eight characters per byte, so a three-byte
            ' array gives 24 characters.
            Return GetBitString(value, False)
        End Function

        ''' <summary>
        ''' Gets a string representation of a byte array with optional spaces between every four bits.
        ''' </summary>
        ''' <remarks>This does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="value">The byte array.</param>
        ''' <param name="space">If true then spaces will be placed every four bits, otherwise no spaces will be placed.</param>
        ''' <returns>A string representing the byte array.</returns>
        Public Shared Function GetBitString(ByVal value As Byte(), ByVal space As Boolean) As String
            Dim sb As New System.Text.StringBuilder
            ' BitArray numbers bits from the least significant bit of the first byte, so each byte
            ' is written low bit first. The byte 1 gives "10000000" and the byte 6 gives
            ' "01100000". A null array makes this constructor throw ArgumentNullException.
            Dim ba As New System.Collections.BitArray(value)
            For i As Integer = 0 To ba.Count - 1
                Dim bit As Boolean = ba.Item(i)

                If space Then
                    ' Index 0 also passes this test, so a spaced string begins with a space. One
                    ' byte of value 1 gives " 1000 0000".
                    If i Mod 4 = 0 Then
                        sb.Append(" ")
                    End If
                End If

                If bit Then
                    sb.Append("1")
                Else
                    sb.Append("0")
                End If
            Next

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Gets a hexadecimal string representation of an int.
        ''' </summary>
        ''' <remarks>The output of this method is in the form 0xXXXX and does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="data">The int to convert to a hexadecimal string.</param>
        ''' <returns>The hexadecimal string of an int.</returns>
        Public Shared Function GetHexString(ByVal data As Integer) As String
            ' BitConverter lays the bytes out in machine order, and the reversing overload turns
            ' that into most significant byte first on a little-endian machine. 1 gives
            ' "0x00000001" and 255 gives "0x000000FF".
            Return GetHexString(BitConverter.GetBytes(data), False)
        End Function

        ''' <summary>
        ''' Gets a hexadecimal string representation of a double.
        ''' </summary>
        ''' <remarks>The output of this method is in the form 0xXXXX and does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="data">The double to convert to a hexadecimal string.</param>
        ''' <returns>The hexadecimal string of a double.</returns>
        Public Shared Function GetHexString(ByVal data As Double) As String
            ' A Double always gives eight bytes, so sixteen hex digits follow the prefix. On a
            ' little-endian machine 1.0 gives "0x3FF0000000000000".
            Return GetHexString(BitConverter.GetBytes(data), False)
        End Function

        ''' <summary>
        ''' Gets a hexadecimal string representation of a float.
        ''' </summary>
        ''' <remarks>The output of this method is in the form 0xXXXX and does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="data">The float to convert to a hexadecimal string.</param>
        ''' <returns>The hexadecimal string of a float.</returns>
        Public Shared Function GetHexString(ByVal data As Single) As String
            ' A Single gives four bytes. On a little-endian machine 1.0 gives "0x3F800000".
            Return GetHexString(BitConverter.GetBytes(data), False)
        End Function

        ''' <summary>
        ''' Gets a hexadecimal string representation of a byte array.
        ''' </summary>
        ''' <remarks>The output of this method is in the form 0xXXXX and does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="data">The byte array to convert to a hexadecimal string.</param>
        ''' <returns>The hexadecimal string of a byte array.</returns>
        Public Shared Function GetHexString(ByVal data As Byte()) As String
            ' Unlike the numeric overloads, a raw array defaults to the brace form, which keeps
            ' the array's own byte order.
            Return GetHexString(data, True)
        End Function

        ''' <summary>
        ''' Gets a hexadecimal string representation of a byte array.
        ''' </summary>
        ''' <remarks>The output of this method is in the form 0xXXXX and does not use a formatted string, which could influence the results in the Immediate Window.</remarks>
        ''' <param name="data">The byte array to convert to a hexadecimal string.</param>
        ''' <param name="formatAsByteArray">True if the output string will be in the form {ByteValue,ByteValue...}. Otherwise, false if the output will 0xValue+Value+...</param>
        ''' <returns>The hexadecimal string of a byte array.</returns>
        Public Shared Function GetHexString(ByVal data As Byte(), ByVal formatAsByteArray As Boolean) As String
            ' Null and empty input both give an empty string, never "0x" or "{}".
            If data Is Nothing OrElse data.Length <= 0 Then Return String.Empty

            Dim hexLookupArray() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"}
            ' One two-character entry per byte, and the digits are always uppercase.
            Dim hexArray(data.Length - 1) As String

            'Iterates through the byte array.
            Dim b As Byte = 0
            For i As Integer = 0 To data.Length - 1
                ' The high nibble is written first, so each byte reads in its usual order even
                ' when the array is later reversed. &H3C gives "3C".
                b = (data(i) And &HF0)
                b = b >> 4
                b = b And &HF
                ' b is always 0 to 15 here, so the lookup index stays in range.
                hexArray(i) = hexLookupArray(b)

                b = (data(i) And &HF)
                hexArray(i) += hexLookupArray(b)
            Next

            ' The brace form keeps array order, so {&H01, &HAB} gives "{01,AB}".
            If formatAsByteArray Then
                Return "{" & String.Join(",", hexArray) & "}"

            Else
                ' Only the byte order is reversed, never the two digits inside a byte, so {&H01,
                ' &HAB} gives "0xAB01".
                Array.Reverse(hexArray)
                Return "0x" & String.Join("", hexArray)
            End If
        End Function

        ''' <summary>
        ''' Gets a value indicating whether being called from an entity (true) or not (false).
        ''' </summary>
        ''' <returns>If true, then being called from an entity. If false, not being called from entity.</returns>
        Public Shared Function IsEntityCaller() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Method used to invoke the DebugMessageCreated event.
        ''' </summary>
        ''' <param name="sender">The Analyzer instance.</param>
        ''' <param name="e">DebugMessageEventArgs of the debug message event.</param>
        Public Shared Sub OnDebugMessageCreated(ByVal sender As Object, ByVal e As DebugMessageEventArgs)
            ' With no handler attached, RaiseEvent does nothing. The event is Shared, so an
            ' attached handler keeps its target alive until it is removed.
            RaiseEvent DebugMessageCreated(sender, e)
        End Sub

        ''' <summary>
        ''' Method used to invoke the DebugMessageCreated event.
        ''' </summary>
        ''' <param name="sender">The Analyzer instance.</param>
        ''' <param name="message">A string containing the message.</param>
        Public Shared Sub OnDebugMessageCreated(ByVal sender As Object, ByVal message As String)
            OnDebugMessageCreated(sender, New DebugMessageEventArgs(message))
        End Sub

        ''' <summary>
        ''' Function used to output the method that is currently being called
        ''' along with any arguments it contains (the method's arguments).
        ''' </summary>
        ''' <returns>A string containing the methods and arguments, if any.</returns>
        Public Shared Function OutputMethodAndArgs() As String
            Return _PrintMethodsAndArgs()
        End Function


        ''' <summary>
        ''' Prints the method and its arguments.
        ''' </summary>
        ''' <param name="method">The MethodBase object.</param>
        ''' <param name="tabCount">The tab depth to print out the method with.</param>
        ''' <param name="argValues">An array of the argument names as strings.</param>
        ''' <returns>A string containing the method and its arguments.</returns>
        Private Shared Function _PrintMethodAndArgs(ByVal method As MethodBase, ByVal tabCount As Integer, ByVal ParamArray argValues As String()) As String
            Dim arguments As ParameterInfo() = method.GetParameters()

            ' A method without parameters gives an empty array and prints as "Name()".
            Dim argNames As String() = New String(arguments.Length - 1) {}
            For i As Integer = 0 To arguments.Length - 1
                argNames(i) = arguments(i).Name
            Next

            ' Tab formatting is for debugging/print messages only.
            Dim tabs As String = String.Empty
            For i As Integer = 0 To tabCount - 1
                tabs += vbTab
            Next

            For i As Integer = 0 To argNames.Length - 1
                ' Values beyond the parameter count are ignored, and parameters without a value
                ' print their name alone. For Foo(a, b) and the values {"1"} the result is "Foo(a
                ' = 1, b)".
                If i < argValues.Length Then
                    argNames(i) += " = " + argValues(i)
                End If
            Next

            Return tabs + method.Name + "(" + String.Join(", ", argNames) + ")"
        End Function

        ''' <summary>
        ''' Builds the printable method and related arguments.
        ''' </summary>
        ''' <param name="argValues">An array of the argument names as strings.</param>
        ''' <returns>A string containing the method and its arguments.</returns>
        Private Shared Function _PrintMethodsAndArgs(ByVal ParamArray argValues As String()) As String
            Dim stackTrace As New StackTrace
            ' Frame 0 is this method and frame 1 the public Analyzer method, so frame 2 is the
            ' method that called it.
            Dim callingMethod As MethodBase = stackTrace.GetFrame(2).GetMethod

            Dim output As String = String.Empty
            Dim filteredOut As Boolean = True

            ' With no filters set, every call builds the trace.
            If _includeMethodEndsWith Is Nothing AndAlso _includeMethodStartsWith Is Nothing Then filteredOut = False

            If _includeMethodEndsWith IsNot Nothing Then
                For i As Integer = 0 To _includeMethodEndsWith.Length - 1
                    ' A match on any one entry is enough, and the comparison is case-sensitive.
                    If callingMethod.Name.EndsWith(_includeMethodEndsWith(i)) Then filteredOut = False
                Next
            End If

            If _includeMethodStartsWith IsNot Nothing Then
                For i As Integer = 0 To _includeMethodStartsWith.Length - 1
                    If callingMethod.Name.StartsWith(_includeMethodStartsWith(i)) Then filteredOut = False
                Next
            End If

            ' When a filter is set and no entry matches, the result is an empty string.
            If Not filteredOut Then
                output = _PrintMethodAndArgs(callingMethod, 0, argValues) & Environment.NewLine

                ' Its callers start at frame 3, and each one is indented one tab deeper than the
                ' last. With the default depth of 6 the output holds seven lines, fewer when the
                ' stack ends sooner.
                For i As Integer = 0 To Math.Min(_callStackDepth, stackTrace.FrameCount - 3) - 1
                    output += _PrintMethodAndArgs(stackTrace.GetFrame(i + 3).GetMethod, i + 1, New String() {}) + Environment.NewLine
                Next
            End If

            Return output
        End Function

        ''' <summary>
        ''' Prints out the method name and argument name.
        ''' </summary>
        ''' <param name="argValues">An array of values to supply the arguments with. There must be at least up to the depth of arguments.</param>
        Public Shared Sub PrintMethodsAndArgs(ByVal ParamArray argValues As String())
            OnDebugMessageCreated(Nothing, _PrintMethodsAndArgs(argValues))
        End Sub

        ''' <summary>
        ''' Prints out the method name and argument name.
        ''' </summary>
        Public Shared Sub PrintMethodsAndArgs()
            OnDebugMessageCreated(Nothing, _PrintMethodsAndArgs())
        End Sub
#End Region


        Private Shared _trackTimer As Stopwatch


        Public Shared Sub StartTrackTime()
            ' Without a debugger this does nothing, and StopTrackTime then returns early too, so
            ' no stopwatch is needed.
            If Not Debugger.IsAttached Then Exit Sub

            ' Each call replaces the stopwatch, so only the most recent start is timed and starts
            ' cannot be nested.
            _trackTimer = New Stopwatch

            _trackTimer.Start()
        End Sub

        Public Shared Sub StopTrackTime(ByVal message As String)
            If Not Debugger.IsAttached Then Exit Sub
            ' This also throws when the debugger was attached after StartTrackTime ran, because
            ' that earlier call created no stopwatch.
            If _trackTimer Is Nothing Then
                Throw New NullReferenceException("Zalrilia.Tools.Debugger.StartTrackTime must be called before StopTrackTime.")
            End If

            ' The elapsed time stays in _trackTimer until the next StartTrackTime.
            _trackTimer.Stop()
            OnDebugMessageCreated(Nothing, message & " : Seconds=" & _trackTimer.Elapsed.TotalSeconds)
        End Sub
    End Class
End Namespace
