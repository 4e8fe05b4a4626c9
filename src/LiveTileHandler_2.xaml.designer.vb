Partial Class LiveTileHandler_2
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage

    '''<summary>
    '''LayoutRoot control.
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''TileListBox control.
    '''</summary>
    Friend WithEvents TileListBox As Global.System.Windows.Controls.ListBox

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/PCFileDownload;component/LiveTileHandler_2.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Global.System.Windows.Controls.Grid)
        Me.TileListBox = CType(Me.FindName("TileListBox"), Global.System.Windows.Controls.ListBox)
    End Sub
End Class
