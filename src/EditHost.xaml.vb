' Lets the user rename a saved host, change its IPv4 address and port, and mark it as a large
' server. The constructor reads the host's name and address from application settings, splits the
' address back into the four octet boxes and the port box, and sets the checkbox from a per-name
' settings flag. Saving rebuilds the address, writes it to UserPC/<name>.txt, and on a rename
' deletes the old file and any live tile pinned for the old name before going back.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls
Imports System.IO.IsolatedStorage
Imports System.IO
Imports Microsoft.Phone.Info
Imports Microsoft.Phone.Shell
Imports System.Text.RegularExpressions
Imports System.Windows.Navigation


Partial Public Class EditHost
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' HostToEdit is the name as loaded, kept so a rename can find the old file and tiles;
    ''' PinedHost and PinedHost2 are the names read for the first and second live tile and stay
    ''' Nothing when unset.
    ''' </summary>
    Dim HostToEdit, IPToEdit, PinedHost, PinedHost2 As String

    Public Sub New()
        InitializeComponent()
        LoadSettings()
    End Sub

    Sub LoadSettings()

        Dim appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings

        If appSettings.Contains("HostToEdit") Then
            HostToEdit = TryCast(IsolatedStorageSettings.ApplicationSettings("HostToEdit"), String)
            ' PCName is filled before the checkbox is set because setting IsChecked to True raises
            ' CheckBox1_Checked, which writes the flag under the name in PCName.
            PCName.Text = HostToEdit
            UpdateCheckBoxStatus(HostToEdit)
        Else
            ' With no stored name HostToEdit stays Nothing, so a later save never counts as the
            ' same file.
            MessageBox.Show("Could not find this host on your phone. There must be something wrong.", "Oops!", MessageBoxButton.OK)
        End If

        If appSettings.Contains("IPtoEdit") Then
            IPToEdit = TryCast(IsolatedStorageSettings.ApplicationSettings("IPtoEdit"), String)
            LoadHostIP(IPToEdit)
        Else
            MessageBox.Show("Could not find this IP info of this host. There must be something wrong.", "Oops!", MessageBoxButton.OK)
        End If

        If appSettings.Contains("PinedHost") Then
            PinedHost = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost"), String)
        End If

        If appSettings.Contains("PinedHost2") Then
            PinedHost2 = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost2"), String)
        End If


    End Sub

    Sub LoadHostIP(HostIP As String)

        Dim HostIPList() As String = HostIP.Split(".", "/", "/", ":")
        Dim AllBoxes() As TextBox = {IP_1, IP_2, IP_3, IP_4, Port}

        ' i - 3 maps parts 3 to 7 onto boxes 0 to 4, so the stored address needs at least eight
        ' parts.
        For i = 3 To 7
            Dim CurrentTextBox As TextBox = AllBoxes.GetValue(i - 3)
            CurrentTextBox.Text = HostIPList.GetValue(i)
        Next

    End Sub

    Private Sub SaveBtn_Click(sender As Object, e As EventArgs)
        Dim NewHostName As String = PCName.Text.Trim(" ")
        ' Builds the same form that LoadHostIP splits; each part is trimmed of spaces only.
        Dim NewHostIP As String = "http://" & IP_1.Text.Trim(" ") & "." & IP_2.Text.Trim(" ") & "." & IP_3.Text.Trim(" ") & "." & IP_4.Text.Trim(" ") & ":" & Port.Text.Trim(" ") & "/~files.lst?recursive"

        ' And evaluates both checks; if either fails nothing is saved and the page stays open.
        If NewHostName <> "" And IsValidUrl(NewHostIP) Then
            SaveThisHost(NewHostName, NewHostIP)
        End If

    End Sub

    Private Sub PCName_GotFocus(sender As Object, e As RoutedEventArgs) Handles PCName.GotFocus
        PCName.SelectAll()
    End Sub

    Private Sub Port_GotFocus(sender As Object, e As RoutedEventArgs) Handles Port.GotFocus
        Port.SelectAll()
    End Sub

    Private Sub IP_1_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP_1.GotFocus
        IP_1.SelectAll()
    End Sub

    Private Sub IP_2_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP_2.GotFocus
        IP_2.SelectAll()
    End Sub

    Private Sub IP_4_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP_4.GotFocus
        IP_4.SelectAll()
    End Sub

    Private Sub IP_3_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP_3.GotFocus
        IP_3.SelectAll()
    End Sub

    Public Function IsValidUrl(url As String) As Boolean
        ' The address is built as AddNew builds it, so AddNew's check serves both.
        Return AddNew.IsValidUrl(url)
    End Function

    Private Sub SaveThisHost(NewHostName As String, NewHostIP As String)

        Try

            Using UserPcStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication() 'Saving

                ' The unchanged name, or one differing only in case on a store that ignores case, is
                ' the same file: only it is replaced and tiles stay.
                Dim SameFile As Boolean = String.Compare(NewHostName, HostToEdit, True) = 0 And UserPcStore.FileExists("UserPC/" & NewHostName & ".txt")

                ' SameFile is decided before this line because creating the file makes it exist;
                ' CreateFile also empties an existing file of this name, and the stream is closed
                ' at once so it can be reopened for writing.
                Dim CreateFile As IsolatedStorageFileStream = UserPcStore.CreateFile("UserPC/" & NewHostName & ".txt")
                CreateFile.Close()

                If UserPcStore.FileExists("UserPC/" & NewHostName & ".txt") Then

                    Try

                        ' FileMode.Open writes into the file just created, and the Using block
                        ' closes it before any old file is removed.
                        Using WriteFile As StreamWriter = New StreamWriter(UserPcStore.OpenFile("UserPC/" & NewHostName & ".txt", FileMode.Open, FileAccess.Write))


                            WriteFile.WriteLine(NewHostIP)

                        End Using

                        ' Only once the new file holds the address does a new name remove the old
                        ' name's file and any tile pinned for it.
                        If Not SameFile Then
                            RemoveHost(HostToEdit)
                            RemoveTile(HostToEdit)
                        End If

                    Catch ex As IsolatedStorageException
                        If ex IsNot Nothing Then
                            MessageBox.Show("Please make sure you have entered a valid name. Host name should not contain special characters.", "Failed to save this host", MessageBoxButton.OK)
                        End If
                    End Try

                Else

                    MessageBox.Show("Please make sure you have entered a valid name. Host name should not contain special characters.", "Failed to create the host name", MessageBoxButton.OK)

                End If

            End Using

        Catch ex As IsolatedStorageException

            If ex IsNot Nothing Then
                MessageBox.Show("Please make sure you have entered a valid name. Host name should not contain special characters.", "Failed to save this host", MessageBoxButton.OK)
            End If

        End Try

        ' Reached after a save or after either catch shows its message, so the page closes even
        ' when nothing was written.
        Me.NavigationService.GoBack()
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As EventArgs)
        Me.NavigationService.GoBack()
    End Sub

    ''' <summary>
    ''' Deletes only if the file exists, so a missing old file is not an error.
    ''' </summary>
    Private Sub RemoveHost(HostName As String)
        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()

            If isoStore.FileExists("UserPC/" & HostName & ".txt") Then
                isoStore.DeleteFile("UserPC/" & HostName & ".txt")
            End If

        End Using
    End Sub

    Private Sub DeleteThisTile(TileUri As String)

        ' Takes the first active tile whose navigation URI contains the path; the two tile paths
        ' differ by "_2", so neither matches the other's tile.
        Dim TileToDelete As ShellTile = (From tile In ShellTile.ActiveTiles
                         Where tile.NavigationUri.ToString().Contains(TileUri)).FirstOrDefault()

        If Not TileToDelete Is Nothing Then
            TileToDelete.Delete()
        End If

    End Sub

    Private Sub RemoveTile(HostToEdit As String)

        ' Compares with the pinned names read at load time; a host pinned to both tiles loses
        ' both.
        If HostToEdit = PinedHost Then
            DeleteThisTile("/LiveTileHandler.xaml")
        End If

        If HostToEdit = PinedHost2 Then
            DeleteThisTile("/LiveTileHandler_2.xaml")
        End If

    End Sub

    Private Sub CheckBox1_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Checked

        Dim HostName As String = PCName.Text.Trim(" ")

        If HostName <> "" Then

            Dim SaveSetting As System.IO.IsolatedStorage.IsolatedStorageSettings = System.IO.IsolatedStorage.IsolatedStorageSettings.ApplicationSettings

            ' The flag is keyed by the name currently typed in PCName, not the loaded name; Add
            ' creates a missing key, the indexer overwrites an existing one, and Save persists it
            ' at once.
            If Not SaveSetting.Contains(HostName & "_IsHugeServer") Then
                SaveSetting.Add(HostName & "_IsHugeServer", "Yes")
                SaveSetting.Save()

            Else
                SaveSetting(HostName & "_IsHugeServer") = "Yes"
                SaveSetting.Save()
            End If

        End If

    End Sub

    Private Sub CheckBox1_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Unchecked

        Dim HostName As String = PCName.Text.Trim(" ")

        If HostName <> "" Then

            Dim SaveSetting As System.IO.IsolatedStorage.IsolatedStorageSettings = System.IO.IsolatedStorage.IsolatedStorageSettings.ApplicationSettings

            ' Unchecking deletes the key rather than storing another value, since IsLargeServer
            ' tests only whether the key exists.
            If SaveSetting.Contains(HostName & "_IsHugeServer") Then
                SaveSetting.Remove(HostName & "_IsHugeServer")
                SaveSetting.Save()
            End If

        End If

    End Sub

    Private Function IsLargeServer(HostName As String) As Boolean

        Dim LargeHost As Boolean = False

        Dim SaveSetting As System.IO.IsolatedStorage.IsolatedStorageSettings = System.IO.IsolatedStorage.IsolatedStorageSettings.ApplicationSettings

        If SaveSetting.Contains(HostName & "_IsHugeServer") Then
            LargeHost = True
        End If

        Return LargeHost

    End Function

    Private Sub UpdateCheckBoxStatus(HostToEdit As String)

        If IsLargeServer(HostToEdit) Then
            ' Setting False on a box that is already unchecked may raise no Unchecked event, so no
            ' key is touched then.
            CheckBox1.IsChecked = True
        Else
            CheckBox1.IsChecked = False
        End If

    End Sub


End Class
