''' <summary>
''' 起動パラメータ
''' </summary>
''' <remarks></remarks>
Public Class MainWindowParam
    '/readfrom:"C:\Windows\Web\Wallpaper\Landscapes" /saveto:"C:\Users\user\Desktop" 
    '/param1:1500 /param2:900 /param3:"tmp"
    Public ReadFrom As String = String.Empty
    Public SaveTo As String = String.Empty
    ''' <summary>
    ''' These are kept as strings. An empty value means the window keeps its own setting for that
    ''' field.
    ''' </summary>
    Public ParamMaxWidth As String = String.Empty
    Public ParamMaxHeight As String = String.Empty
    Public ParamFileNamePrefix As String = String.Empty
End Class
