''' <summary>
''' Resizeに関わる設定情報
''' </summary>
''' <remarks></remarks>
Public Structure ResizeImageParam
    Public Property saveFolderPath As String
    ''' <summary>
    ''' Bounding box in pixels; CulculateSize scales by whichever of the two ratios is smaller.
    ''' </summary>
    Public Property maxWidth As Integer
    Public Property maxHeight As Integer
    Public Property fileNamePrefix As String
    Public Property saveFormat As String
    Public Property resizeMethod As String
End Structure
