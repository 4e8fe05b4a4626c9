Partial Public Class EditHost
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot Name
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''TitlePanel Name
    '''</summary>
    Friend WithEvents TitlePanel As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''ApplicationTitle Name
    '''</summary>
    Friend WithEvents ApplicationTitle As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ContentPanel Name
    '''</summary>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''MainStackPanel Name
    '''</summary>
    Friend WithEvents MainStackPanel As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''PCName Name
    '''</summary>
    Friend WithEvents PCName As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP_1 Name
    '''</summary>
    Friend WithEvents IP_1 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP_2 Name
    '''</summary>
    Friend WithEvents IP_2 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP_3 Name
    '''</summary>
    Friend WithEvents IP_3 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP_4 Name
    '''</summary>
    Friend WithEvents IP_4 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''Port Name
    '''</summary>
    Friend WithEvents Port As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''CheckBox1 Name
    '''</summary>
    Friend WithEvents CheckBox1 As Global.System.Windows.Controls.CheckBox
    
    '''<summary>
    '''Instructions Name
    '''</summary>
    Friend WithEvents Instructions As Global.System.Windows.Controls.TextBlock
    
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
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/PCFileDownload;component/EditHost.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.TitlePanel = CType(Me.FindName("TitlePanel"),Global.System.Windows.Controls.StackPanel)
        Me.ApplicationTitle = CType(Me.FindName("ApplicationTitle"),Global.System.Windows.Controls.TextBlock)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.MainStackPanel = CType(Me.FindName("MainStackPanel"),Global.System.Windows.Controls.StackPanel)
        Me.PCName = CType(Me.FindName("PCName"),Global.System.Windows.Controls.TextBox)
        Me.IP_1 = CType(Me.FindName("IP_1"),Global.System.Windows.Controls.TextBox)
        Me.IP_2 = CType(Me.FindName("IP_2"),Global.System.Windows.Controls.TextBox)
        Me.IP_3 = CType(Me.FindName("IP_3"),Global.System.Windows.Controls.TextBox)
        Me.IP_4 = CType(Me.FindName("IP_4"),Global.System.Windows.Controls.TextBox)
        Me.Port = CType(Me.FindName("Port"),Global.System.Windows.Controls.TextBox)
        Me.CheckBox1 = CType(Me.FindName("CheckBox1"),Global.System.Windows.Controls.CheckBox)
        Me.Instructions = CType(Me.FindName("Instructions"),Global.System.Windows.Controls.TextBlock)
    End Sub
End Class
