''' <summary>
''' The log shared by the barcode engine and the label printer: each entry at or above Level goes
''' to standard error with its time and level.
''' </summary>
Public Class Logger

    Public Enum LogLevel
        Debug = 0
        Info = 1
        Warn = 2
        [Error] = 3
        Fatal = 4
    End Enum

    Public Shared Property Level As LogLevel = LogLevel.Info

    Public Shared Sub Log(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
        If Level < Logger.Level Then Return
        Console.Error.WriteLine("{0:yyyy-MM-dd HH:mm:ss} {1}: {2}", DateTime.Now, Level, String.Format(Format, Args))
    End Sub

    Public Shared Sub Write(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
        Log(Level, Format, Args)
    End Sub

    Public Shared Sub WaitForLogger()
        Console.Error.Flush()
    End Sub

End Class
