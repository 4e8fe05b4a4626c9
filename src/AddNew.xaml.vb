Imports Microsoft.Phone.Controls
Imports System.Windows
Imports System.Text.RegularExpressions
Imports System.IO.IsolatedStorage
Imports System.IO
Partial Public Class AddNew
    Inherits PhoneApplicationPage
    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs)
        Me.NavigationService.GoBack()
    End Sub
    Private Sub Add_Click(sender As Object, e As EventArgs)
        ' Only spaces are trimmed. The name becomes both the file name under UserPC and the prefix
        ' of the settings key.
        Dim DesiredPCName As String = PCName.Text.Trim(" ")

        'Combine all inputs into one string
        Dim DesiredPCIP As String = "http://" + IP_1.Text.Trim(" ") + "." + IP_2.Text.Trim(" ") + "." + IP_3.Text.Trim(" ") + "." + IP_4.Text.Trim(" ") + ":" + Port.Text.Trim(" ") + "/~files.lst?recursive"
        'Check to see if the name and the format of the input are correct
        If DesiredPCName <> "" And IsValidUrl(DesiredPCIP) Then
            SaveThisHost(DesiredPCName, DesiredPCIP)
        Else
            ' An empty name or an address the pattern rejects goes back without saving or showing
            ' a message.
            Me.NavigationService.GoBack()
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

    Public Shared Function IsValidUrl(ByVal url As String) As Boolean
        ' The whole address must match: four numbers from 0 to 255 and a port from 1 to 65535.
        Dim pattern As String = "^http(s)?://((25[0-5]|2[0-4]\d|1?\d?\d)\.){3}(25[0-5]|2[0-4]\d|1?\d?\d):(6553[0-5]|655[0-2]\d|65[0-4]\d\d|6[0-4]\d{3}|[1-5]\d{4}|[1-9]\d{0,3})(/[\w- ./?%&=~]*)?$"
        Dim Reg As New Regex(pattern)
        Return Reg.IsMatch(url)
    End Function

    Private Sub SaveThisHost(ByVal HostName As String, ByVal HostIP As String)
        Try
            Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
                'legal name char and ip_1 to 4 format have been checked by we still need to make sure that the HostName doesn't contain special char
                If Not IsoStore.DirectoryExists("UserPC") Then
                    IsoStore.CreateDirectory("UserPC")
                End If
                ' Each computer is kept as UserPC/<name>.txt, so saving the same name again reuses
                ' that file.
                If Not IsoStore.FileExists("UserPC/" + HostName + ".txt") Then
                    'create the file if it doesn't exist
                    Dim TempStream As IsolatedStorageFileStream = IsoStore.CreateFile("UserPC/" + HostName + ".txt")
                    ' Close the creation stream so the file is not still open when it is reopened
                    ' for writing below.
                    TempStream.Close()
                End If
                'if the file already exist or has been created, test if we can open the file. If still failed, ask user 
                'to re-try.   
                If IsoStore.FileExists("UserPC/" + HostName + ".txt") Then
                    'save the user ip in file
                    Try
                        Using writer As New StreamWriter(IsoStore.OpenFile("UserPC/" + HostName + ".txt", FileMode.Create, FileAccess.Write))
                            writer.WriteLine(HostIP)
                        End Using
                    Catch ex As IsolatedStorageException
                        ' A name with characters the file system rejects fails here when opening
                        ' the file.
                        MessageBox.Show("Please make sure you have entered a valid name. Host name should not contain special characters.", "Failed to save this host", MessageBoxButton.OK)
                    End Try
                Else
                    MessageBox.Show("Please make sure you have entered a valid name. Host name should not contain special characters.", "Failed to save this host", MessageBoxButton.OK)
                End If
            End Using
        Catch ex As IsolatedStorageException
            MessageBox.Show("Something has gone wrong, you can report the details to support@example.example")
        End Try
        ' Going back happens on every path, including after an error message.
        Me.NavigationService.GoBack()
    End Sub

    ''' <summary>
    ''' The large data flag is stored as "&lt;name&gt;_IsHugeServer" = "Yes" as soon as the box is
    ''' checked, separately from saving the host file.
    ''' </summary>
    Private Sub CheckBox1_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Checked

        Dim HostName As String = PCName.Text.Trim(" ")

        If HostName <> "" Then
            'add it to IsolatedStorageSettings.ApplicationSettings()
            Dim Settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings()

            'see if the huge data server setting has been established
            If Not Settings.Contains(HostName + "_IsHugeServer") Then
                ' Add throws on a key that already exists, hence the Contains check above.
                Settings.Add(HostName + "_IsHugeServer", "Yes")
                ' Save writes the settings to storage now rather than when the app closes.
                Settings.Save()
            Else
                Settings(HostName + "_IsHugeServer") = "Yes"
                Settings.Save()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unchecking removes the key instead of storing a "No" value, so a missing key means not huge.
    ''' </summary>
    Private Sub CheckBox1_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Unchecked

        Dim HostName As String = PCName.Text.Trim(" ")
        If HostName <> "" Then
            Dim Settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings()
            If Settings.Contains(HostName + "_IsHugeServer") Then
                Settings.Remove(HostName + "_IsHugeServer")
                Settings.Save()
            End If

        End If

    End Sub
End Class
