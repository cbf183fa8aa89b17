' Holds one image entry as a bindable item. Every setter stores the value and then raises
' PropertyChanged with the property's name so WPF bindings refresh, even when the value did not
' change. IsTarget starts as True for each new instance, while the three string properties start
' empty.
Imports System.ComponentModel      'NotifyPropertyChanged
Imports System.Windows

Public Class mImageFileInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, _
                          ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' ViewModelに、PropertyChangedを通知する
    ''' </summary>
    ''' <param name="senderName">通知を発したプロパティ名</param>
    ''' <remarks></remarks>
    Private Sub RaiseEvent_PropertyChanged(ByVal senderName As String)
        ' The sender is this item. The name passed in must match the property's own name exactly,
        ' or views bound to that property will not refresh.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(senderName))
    End Sub

#Region "プロパティ"

    ''' <summary>
    ''' Defaults to True, so a new entry has IsTarget set until something clears it.
    ''' </summary>
    Private xIsTarget As Boolean = True
    Public Property IsTarget() As Boolean
        Get
            Return xIsTarget
        End Get
        Set(ByVal value As Boolean)
            xIsTarget = value
            RaiseEvent_PropertyChanged("IsTarget")
        End Set
    End Property


    Private xFilePath As String = ""
    Public Property FilePath() As String
        Get
            Return xFilePath
        End Get
        Set(ByVal value As String)
            xFilePath = value
            RaiseEvent_PropertyChanged("FilePath")
        End Set
    End Property

    Private xThumbnailPath As String = ""
    Public Property ThumbnailPath() As String
        Get
            Return xThumbnailPath
        End Get
        Set(ByVal value As String)
            xThumbnailPath = value
            RaiseEvent_PropertyChanged("ThumbnailPath")
        End Set
    End Property

    Private xFileName As String = ""
    Public Property FileName() As String
        Get
            Return xFileName
        End Get
        Set(ByVal value As String)
            xFileName = value
            RaiseEvent_PropertyChanged("FileName")
        End Set
    End Property

#End Region

End Class
