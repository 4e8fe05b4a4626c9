<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainPage
    Inherits Global.Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot Grid
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''MainPage control.
    '''</summary>
    Friend WithEvents [MainPage] As Global.Microsoft.Phone.Controls.Panorama
    
    '''<summary>
    '''locations control.
    '''</summary>
    Friend WithEvents locations As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''TileViewPage control.
    '''</summary>
    Friend WithEvents TileViewPage As Global.Microsoft.Phone.Controls.PanoramaItem
    
    '''<summary>
    '''TileListBox control.
    '''</summary>
    Friend WithEvents TileListBox As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''ListViewPage control.
    '''</summary>
    Friend WithEvents ListViewPage As Global.Microsoft.Phone.Controls.PanoramaItem
    
    '''<summary>
    '''listViewList control.
    '''</summary>
    Friend WithEvents listViewList As Global.System.Windows.Controls.ListBox
    
    '''<summary>
    '''Progressbar1 control.
    '''</summary>
    Friend WithEvents Progressbar1 As Global.System.Windows.Controls.ProgressBar
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/PCFileDownload;component/MainPage.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.MainPage = CType(Me.FindName("MainPage"),Global.Microsoft.Phone.Controls.Panorama)
        Me.locations = CType(Me.FindName("locations"),Global.System.Windows.Controls.ListBox)
        Me.TileViewPage = CType(Me.FindName("TileViewPage"),Global.Microsoft.Phone.Controls.PanoramaItem)
        Me.TileListBox = CType(Me.FindName("TileListBox"),Global.System.Windows.Controls.ListBox)
        Me.ListViewPage = CType(Me.FindName("ListViewPage"),Global.Microsoft.Phone.Controls.PanoramaItem)
        Me.listViewList = CType(Me.FindName("listViewList"),Global.System.Windows.Controls.ListBox)
        Me.Progressbar1 = CType(Me.FindName("Progressbar1"),Global.System.Windows.Controls.ProgressBar)
    End Sub
End Class
