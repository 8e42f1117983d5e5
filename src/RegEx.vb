' Shared string helpers, most of which build a regular expression on each call and then test the
' input, delete characters from it or extract part of it. The path helpers treat only the
' backslash as a separator. GetDirectory removes GetBasename's result from the end of the path, so
' the two must stay consistent. The two file checks keep a cached invalid-character array in a
' Static local; apart from that, calls share no state.
Imports System.IO

Public Class RegEx

    Public Shared Function IsValidIP(ipAddress As String) As Boolean
        Dim pattern As String = "^([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])(\.([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])){3}$"
        Dim expression As New System.Text.RegularExpressions.Regex(pattern)
        ' Nothing and the empty string return False before matching, because Regex.IsMatch throws
        ' on a null input.
        If String.IsNullOrEmpty(ipAddress) Then
            Return False
        End If
        Return expression.IsMatch(ipAddress, 0)
    End Function

    Public Shared Function ReverseString(value As String) As String
        ' The string is reversed one UTF-16 code unit at a time.
        Dim chars As Char() = value.ToCharArray()
        Array.Reverse(chars)
        Return New String(chars)
    End Function

    Public Shared Function GetAlpha(value As String) As String
        ' Every character outside the ASCII letters is removed, so an accented letter such as é is
        ' dropped as well.
        Dim expression As New System.Text.RegularExpressions.Regex("[^a-zA-Z]")
        Return expression.Replace(value, String.Empty)
    End Function

    Public Shared Function GetAlphaNumeric(value As String) As String
        Dim expression As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
        Return expression.Replace(value, String.Empty)
    End Function

    Public Shared Function GetAlphaNumericAndLines(value As String) As String
        ' Keeps ASCII letters, digits, underscore and hyphen; the hyphen is placed last in the
        ' class so it is read literally.
        Dim expression As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9_-]")
        Return expression.Replace(value, String.Empty)
    End Function

    Public Shared Function GetBasename(value As String) As String
        ' Matches the last backslash and everything after it, then strips the backslash, so
        ' C:\dir\file.txt gives file.txt. A value with no backslash, or one ending in a backslash,
        ' gives an empty string.
        Dim expression As New System.Text.RegularExpressions.Regex("\\[^\\]+$")
        Return expression.Match(value).Groups(0).Value.Replace("\", "")
    End Function

    Public Shared Function GetDirectory(value As String) As String
        ' The basename's length is cut off the end, so the directory keeps its trailing backslash:
        ' C:\dir\file.txt gives C:\dir\. With no backslash the basename is empty and the whole
        ' value comes back.
        Return value.Substring(0, value.Length - GetBasename(value).Length)
    End Function

    Public Shared Function GetFilenameExtension(value As String) As String
        ' The match cannot cross a dot or a backslash. So archive.tar.gz gives gz, and C:\a.b\file
        ' gives an empty string.
        Dim expression As New System.Text.RegularExpressions.Regex("\.[^\\.]+$")
        Return expression.Match(value).Groups(0).Value.Replace(".", "")
    End Function

    Public Shared Function GetLineCount(value As String) As Integer
        ' Counts occurrences of the platform newline sequence and adds one. An empty string
        ' therefore counts as one line, and text ending in a newline gets an extra empty line.
        Dim expression As New System.Text.RegularExpressions.Regex(Environment.NewLine, System.Text.RegularExpressions.RegexOptions.Multiline)
        Return expression.Matches(value).Count + 1
    End Function

    Public Shared Function GetNumericInteger(value As String) As Integer
        Dim expression As New System.Text.RegularExpressions.Regex("[^0-9]")
        ' All digits are joined before parsing, so a1b2 gives 12 and -5 gives 5. A digit string
        ' beyond Integer range makes Integer.Parse throw OverflowException.
        Dim digits As String = expression.Replace(value, String.Empty)
        If String.IsNullOrEmpty(digits) Then
            Return 0
        End If
        Return Integer.Parse(digits)
    End Function

    Public Shared Function GetNumerics(value As String) As Integer()
        Dim expression As New System.Text.RegularExpressions.Regex("[^0-9]")
        Dim current As String
        Dim numbers As List(Of Integer)
        ' Each non-digit becomes a hyphen separator, and then each run of digits between
        ' separators is collected. For example, x12y3 becomes -12-3, which gives {12, 3}.
        Dim separated As String = expression.Replace(value, "-")
        current = String.Empty
        numbers = New List(Of Integer)()
        For i As Integer = 0 To separated.Length - 1
            If separated(i) = "-" Then
                If Not String.IsNullOrEmpty(current) Then
                    numbers.Add(CInt(current))
                    current = String.Empty
                End If
            Else
                current &= separated(i)
            End If
        Next
        ' Adds a digit run that reaches the end of the string, since no separator follows it.
        If Not String.IsNullOrEmpty(current) Then
            numbers.Add(CInt(current))
        End If
        Return numbers.ToArray()
    End Function

    Public Shared Function GetNumericSingle(value As String) As Single
        ' Keeps digits, commas and dots, then parses with the current culture, so how 1,5 is read
        ' depends on that culture's separators.
        Dim expression As New System.Text.RegularExpressions.Regex("[^0-9,.]")
        Dim digits As String = expression.Replace(value, String.Empty)
        If String.IsNullOrEmpty(digits) Then
            Return 0.0F
        End If
        Return Single.Parse(digits)
    End Function

    Public Shared Function StripSlashes(value As String) As String
        Return value.Replace("\", String.Empty).Replace("/", String.Empty)
    End Function

    Public Shared Function FilePathIsOK(testFilePath As String) As Boolean
        ' Static local: the array is fetched on the first call and reused by every later call.
        Static invalidPathChars As Char() = Path.GetInvalidPathChars()
        Return testFilePath.IndexOfAny(invalidPathChars) < 0
    End Function

    Public Shared Function FileNameIsOK(testFileName As String) As Boolean
        Static invalidFileNameChars As Char() = Path.GetInvalidFileNameChars()
        Return testFileName.IndexOfAny(invalidFileNameChars) < 0
    End Function

End Class
