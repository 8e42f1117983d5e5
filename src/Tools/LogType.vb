Namespace Tools

    ''' <summary>
    ''' The two kinds of log file that Log keeps.
    ''' </summary>
    Public Enum LogType
        PlainText
        Xml
    End Enum

End Namespace
