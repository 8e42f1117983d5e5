' Stand-in for SQL Server Compact's System.Data.SqlServerCe.SqlCeException, which no package
' registry reachable here serves. Only what Zalrilia.Tools.Log reads: Message, Source and
' StackTrace, all inherited.
Namespace System.Data.SqlServerCe

    ''' <summary>
    ''' The exception that a SQL Server Compact data provider throws.
    ''' </summary>
    <Serializable()>
    Public Class SqlCeException
        Inherits System.Data.Common.DbException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
