''' <summary>
''' Reads command-line arguments written as key:value and splits each at its first colon, so a value
''' such as a drive path keeps its own colon: "/readfrom:C:\img" gives key "/readfrom" and value
''' "C:\img". Recognized keys go into a MainWindowParam, and an argument with no colon is skipped.
''' MainWindow is then built from that parameter, shown, and disposed when it closes.
''' </summary>
Class Application

    ''' <summary>
    ''' 起動パラメータを MainWindowParam に読み込み、MainWindow を表示する
    ''' </summary>
    ''' <remarks>/readfrom:"folder" /saveto:"folder" /param1:幅 /param2:高さ /param3:"prefix" の形式以外の引数は無視</remarks>
    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        Dim param As New MainWindowParam
        For Each arg As String In e.Args
            '値に「:」を含むことがあるので、最初の「:」で分ける
            Dim pos As Integer = arg.IndexOf(":")
            If pos < 0 Then Continue For
            Dim value As String = arg.Substring(pos + 1)
            Select Case arg.Substring(0, pos)
                Case "/readfrom" : param.ReadFrom = value
                Case "/saveto" : param.SaveTo = value
                Case "/param1" : param.ParamMaxWidth = value
                Case "/param2" : param.ParamMaxHeight = value
                Case "/param3" : param.ParamFileNamePrefix = value
            End Select
        Next

        Dim window As New MainWindow(param)
        AddHandler window.Closed, Sub() window.Dispose()
        window.Show()
    End Sub

End Class
