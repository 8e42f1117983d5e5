' Thin WMI wrappers over System.Management, used by MemoryUsage, plus a lookup of an assembly's
' product version. Each WmiQuery overload builds WQL text, runs a ManagementObjectSearcher and
' converts property values to strings, using n/a when a value is Nothing. The overloads differ in
' what they return: the first value found, the values of named properties in the caller's order,
' or every property of every object in enumeration order.
Imports System.Management
Imports System.Reflection

Namespace SystemInfo

    Public Class Query

        Public Shared Function FileVersion(type As Type) As String
            ' Reads ProductVersion from the file version resource of the assembly that defines the
            ' given type, found through its path on disk.
            Return FileVersionInfo.GetVersionInfo(Assembly.GetAssembly(type).Location).ProductVersion
        End Function

        Friend Shared Function WmiQuery(table As String, row As String) As String
            Dim objectQuery As ObjectQuery
            ' The names are placed directly into the WQL text, so they must be plain class and
            ' property names.
            Dim queryString As String = "SELECT " & row & " FROM " & table
            objectQuery = New ObjectQuery(queryString)
            Using searcher As New ManagementObjectSearcher(objectQuery)
                For Each mo As ManagementObject In searcher.Get()
                    Dim prop As PropertyData
                    ' Returns from inside both loops, so only the first property of the first
                    ' object is read; an empty result set gives an empty string.
                    For Each prop In mo.Properties
                        If prop.Value Is Nothing Then
                            Return "n/a"
                        End If
                        Return prop.Value.ToString()
                    Next
                    mo.Dispose()
                Next
            End Using
            Return String.Empty
        End Function

        Friend Shared Function WmiQuery(table As String, rows As String()) As String()
            Dim i As Integer
            Dim objectQuery As ObjectQuery
            Dim queryString As String
            Dim values(rows.Length - 1) As String
            Dim searcher As ManagementObjectSearcher
            Dim mo As ManagementObject
            Dim prop As PropertyData
            For i = 0 To values.Length - 1
                values(i) = "n/a"
            Next
            ' Selects every property and keeps only those named in rows, placing each value at its
            ' name's index in rows. With several objects, a later object's non-null value
            ' overwrites an earlier one, and names never found stay n/a.
            queryString = "SELECT * FROM " & table
            objectQuery = New ObjectQuery(queryString)
            searcher = New ManagementObjectSearcher(objectQuery)
            Using searcher
                For Each mo In searcher.Get()
                    For Each prop In mo.Properties
                        If rows.Contains(prop.Name) Then
                            i = Array.IndexOf(rows, prop.Name)
                            If prop.Value IsNot Nothing Then
                                values(i) = prop.Value.ToString()
                            End If
                        End If
                    Next
                    mo.Dispose()
                Next
            End Using
            Return values
        End Function

        Friend Shared Function WmiQuery(queryString As String) As String()
            Dim objectQuery As New ObjectQuery(queryString)
            Dim results As String()
            Using searcher As New ManagementObjectSearcher(objectQuery)
                ' With two objects of three properties each, the array starts with 2 slots, grows
                ' by one from the third value on, and ends with 6.
                results = New String(searcher.Get().Count - 1) {}
                Dim index As Integer = 0
                For Each mo As ManagementObject In searcher.Get()
                    Dim prop As PropertyData
                    For Each prop In mo.Properties
                        ' Starts at one slot per object and grows for objects with several properties.
                        If index = results.Length Then ReDim Preserve results(index)
                        If prop.Value Is Nothing Then
                            results(index) = "n/a"
                        Else
                            results(index) = prop.Value.ToString()
                        End If
                        index += 1
                    Next
                    mo.Dispose()
                Next
            End Using
            Return results
        End Function

    End Class

End Namespace
