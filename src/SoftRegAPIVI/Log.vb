Namespace SoftRegAPIVI
''' <summary>
''' 日志类，写入程序目录下的日志文件
''' </summary>
Public Class Log
    ''' <summary>
    ''' 追加一行日志：时间和内容
    ''' </summary>
    Public Shared Sub WriteLine(ByVal text As String)
        ' The file sits in the program's base directory; LoginTests reads the log from this same
        ' path.
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log.txt")
        ' AppendAllText creates the file if it is missing. The timestamp uses the current
        ' culture's date format.
        IO.File.AppendAllText(path, DateTime.Now.ToString() & " " & text & Environment.NewLine)
    End Sub
End Class
End Namespace
