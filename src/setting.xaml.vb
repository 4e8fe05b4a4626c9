' Settings page that stores an optional limit value in the application settings and can wipe the
' app's saved data. Whether the FldVwLimit key exists is itself the on/off state. loadsettings
' turns the switch on when the key is found, and the switch handlers add or remove it. The save
' button writes only numbers of 50 or less before navigating back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls
Imports System.IO.IsolatedStorage

Partial Public Class settings
    Inherits PhoneApplicationPage

    Private FldVwLimit As String

    Public Sub New()
        InitializeComponent()
        ' This runs after InitializeComponent because it reads and sets LimitBox and
        ' ToggleSwitch1.
        Call loadsettings()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs)
        ' Stored settings stay as they are, but the switch handlers may already have written or
        ' removed the key.
        NavigationService.GoBack()

    End Sub

    Private Sub Add_Click(sender As Object, e As EventArgs)
        ' The text is converted to a number for the comparison, so "75" shows the warning and
        ' saves nothing. Text that is not a number puts 50 back in the box and saves nothing.
        If Not IsNumeric(LimitBox.Text) Then
            LimitBox.Text = 50
        ElseIf LimitBox.Text > 50 Then
            MessageBox.Show("You have set a limit greater than 50, this will significantly affect the performance and it is suggested that you decrease the limit to around 50 or even consider check the 'huge server' check box.", "Limit too high", MessageBoxButton.OK)
            LimitBox.Text = 50
        Else
            ' The text is stored as a string, so loadsettings can put it back with CStr.
            Dim iso As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
            If Not iso.Contains("FldVwLimit") Then
                iso.Add("FldVwLimit", LimitBox.Text)
                iso.Save()
            Else
                iso("FldVwLimit") = LimitBox.Text
                iso.Save()
            End If

            NavigationService.GoBack()
        End If
    End Sub

    ''' <summary>
    ''' This saves the box text as it stands, because the numeric and 50 checks run only in
    ''' Add_Click.
    ''' </summary>
    Private Sub ToggleSwitch1_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleSwitch1.Checked
        LimitBox.IsEnabled = True
        Dim iso As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not iso.Contains("FldVwLimit") Then
            iso.Add("FldVwLimit", LimitBox.Text)
            iso.Save()
        Else
            iso("FldVwLimit") = LimitBox.Text
            iso.Save()
        End If
    End Sub

    Private Sub loadsettings()
        Dim iso As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If iso.Contains("FldVwLimit") Then
            LimitBox.Text = CStr(IsolatedStorageSettings.ApplicationSettings("FldVwLimit"))
            ' If the switch raises Checked here, ToggleSwitch1_Checked writes back the value just
            ' loaded, so storage is unchanged.
            ToggleSwitch1.IsChecked = True
        Else
            ToggleSwitch1.IsChecked = False
        End If
    End Sub

    Private Sub ToggleSwitch1_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleSwitch1.Unchecked
        ' Removing the key is what marks the limit as off, and the box keeps its text but is
        ' disabled.
        LimitBox.IsEnabled = False
        Dim iso As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If iso.Contains("FldVwLimit") Then
            iso.Remove("FldVwLimit")
            iso.Save()
        End If
    End Sub

    Private Sub reset_click(sender As Object, e As RoutedEventArgs)
        Dim appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        ' Clear empties every setting, not only the limit.
        appSettings.Clear()
        appSettings.Save()

        Using store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
            If (store.DirectoryExists("UserPC")) Then
                ' Remove deletes the app's whole isolated store, but only when a UserPC folder
                ' exists. Otherwise only the settings are cleared, no message appears, and the
                ' page still navigates back.
                store.Remove()
                MessageBox.Show("You can now start all over again", "App has been reset", MessageBoxButton.OK)
            End If
        End Using
        NavigationService.GoBack()
    End Sub

End Class
