' Browses a folder listing served over HTTP and shows its entries as a tappable list of coloured
' type icons and names. On load, the saved host name is read from application settings, and its
' stored root address is read from isolated storage into rooturl and url. The HTML of the current
' folder is downloaded asynchronously, and the slice between the table tag and its end tag is
' scanned line by line for links. Each link becomes a DocTile in ListOfDocs, which is rendered in
' the same order into listViewList. Tapping a folder loads it by the same path, while tapping a
' file hands its address to the phone's browser.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.Phone
Imports System.Collections.Generic
Imports System.Net
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Text.RegularExpressions
Imports Microsoft.Phone.Controls
Imports System.Windows.Media.Imaging
Imports Microsoft.Phone.Tasks
Partial Public Class LargeServerTileHandler
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' Address of the folder being shown. Process appends each link to it, so it should end with
    ''' "/".
    ''' </summary>
    Dim url As String = ""
    ''' <summary>
    ''' Address of the top folder, read from the saved host file. It stays empty if that file is
    ''' missing.
    ''' </summary>
    Dim rooturl As String = ""
    Dim HostName As String = ""
    ''' <summary>
    ''' Entries of the current folder, in the same order as the rows of listViewList, so a row's
    ''' index is also its index here.
    ''' </summary>
    Dim ListOfDocs As New List(Of DocTile)

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' loadsettings must run first, because it fills rooturl. Without a saved host file, rooturl is
    ''' empty and loadwebpage only shows the invalid URL message.
    ''' </summary>
    Private Sub PhoneApplicationPage_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        loadsettings()
        loadwebpage(rooturl)
    End Sub

#Region "Populating ListView with files"
    Private Sub loadsettings()
        Dim appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If appSettings.Contains("HugeServer_tile") = True Then
            HostName = TryCast(IsolatedStorageSettings.ApplicationSettings("HugeServer_tile"), String)
            GetHostURL(HostName)
        Else
            MessageBox.Show("The isolatedstorage does not contain any saved server information, you may try add it again.", "Couldn't load saved settings", MessageBoxButton.OK)
        End If
    End Sub
    Private Sub wc_DownloadStringCompleted(sender As Object, e As DownloadStringCompletedEventArgs)
        Progressbar1.IsIndeterminate = False
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message, "An error occured when downloading directories from server", MessageBoxButton.OK)
        Else
            currentdir.Text = url.Replace(rooturl, HostName & "/").ToLowerInvariant
            Dim source = e.Result
            ' IndexOf returns -1 when there is no table, which gives 162. A table at index 0 gives
            ' exactly 163. The next check rejects both cases, so only a table found after the page
            ' start is parsed.
            Dim start = source.IndexOf("<table ") + 163
            Dim finish = source.IndexOf("</table>")
            If start > 163 And finish > start Then
                source = source.Substring(start, finish - start)
                ProcessSource(source)
                If ListOfDocs IsNot Nothing Then : Populate_ListView(ListOfDocs) : End If
            Else
                MessageBox.Show("Has the directory been removed from HFS since it was last visited?", "Empty directory", MessageBoxButton.OK)
                ' A page without the expected table sends the user back to the root folder, unless
                ' it is the root, which then shows the message once.
                If url <> rooturl Then
                    url = rooturl
                    loadwebpage(rooturl)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ListOfDocs from scratch, so the entries of a previous folder never remain.
    ''' </summary>
    Private Sub ProcessSource(ByVal Source As String)
        ListOfDocs.Clear()
        Dim reader As StringReader = New StringReader(Source)
        While (True)
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then Return
            ' Lines without a link, such as the rest of a table row, are skipped.
            If line.Length > 10 And line.Contains("<a href") Then
                ProcessALine(line)
            End If
        End While

    End Sub
    Private Sub ProcessALine(ByVal aLine As String)

        ' Adding 9 skips the text `<a href="`, so start points at the first character of the link
        ' target.
        Dim start As Integer = aLine.IndexOf("<a href") + 9
        Dim finish As Integer = aLine.IndexOf(">", start)
        If start > 8 And finish > start Then
            ' The extra -1 drops the closing quote, e.g. `<a href="docs/">` yields "docs/".
            Dim link As String = aLine.Substring(start, finish - start - 1)
            Process(link)
        Else
            ' A line with "<a href" but no ">" after it shows this message and reloads the root.
            MessageBox.Show("Has the directory been removed from HFS since it was last visited?", "Empty directory", MessageBoxButton.OK)
            url = rooturl
            loadwebpage(rooturl)
        End If
    End Sub

    ''' <summary>
    ''' The parameter hides the url field, so this only downloads the given address. The caller must
    ''' set the field itself.
    ''' </summary>
    Private Sub loadwebpage(ByVal url As String)
        If IsValidUrl(url) = True Then
            Progressbar1.IsIndeterminate = True
            ' A new WebClient is made for each request, and wc_DownloadStringCompleted does all
            ' the parsing when it finishes.
            Dim wc As New WebClient
            AddHandler wc.DownloadStringCompleted, AddressOf wc_DownloadStringCompleted
            wc.DownloadStringAsync(New Uri(url, UriKind.Absolute))
        Else
            MessageBox.Show("Has the server been deleted from the main UI or has its IP been changed?. You can report this error to support@mail.example if you want.", "Invalid URL", MessageBoxButton.OK)
            ' Falls back to the root only once, which stops endless recursion when the root itself
            ' is invalid.
            If url <> rooturl Then
                url = rooturl
                loadwebpage(rooturl)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Line is the raw link, which is still URL-encoded. The decoded form is used only for display,
    ''' and the raw form is used to build the address.
    ''' </summary>
    Private Sub Process(ByVal Line As String)

        Dim decoded As String
        decoded = HttpUtility.UrlDecode(Line)

        Dim newDoc As New DocTile
        ' A trailing slash marks a folder, e.g. "Photos/" gives Title "Photos" and Type "folder".
        If decoded.EndsWith("/") Then
            newDoc.Title = decoded.TrimEnd("/"c)
            newDoc.Type = "folder"
        Else
            ' The split is at the last dot, so "a.tar.gz" gives Title "a.tar" and Type "gz". A
            ' name with no dot, or whose only dot is first, such as ".hidden", keeps its full name
            ' as the title.
            If decoded.LastIndexOf(".") > 0 Then
                newDoc.Title = decoded.Substring(0, decoded.LastIndexOf("."))
                newDoc.Type = decoded.Substring(decoded.LastIndexOf(".") + 1)

            Else

                newDoc.Title = decoded

                newDoc.Type = "unknowntype"
            End If
        End If

        newDoc.url = New Uri(url & Line, UriKind.Absolute)
        ListOfDocs.Add(newDoc)

    End Sub
    ''' <summary>
    ''' Rows are added in list order, which keeps the row index equal to the ListOfDocs index that
    ''' FileNameContainer_Tap relies on.
    ''' </summary>
    Private Sub Populate_ListView(ByVal ListOfDocsToDisplay As List(Of DocTile))
        listViewList.Items.Clear()
        Dim FileTypeAndFileName As StackPanel

        For i As Integer = 0 To ListOfDocsToDisplay.Count - 1
            Dim current As DocTile = ListOfDocsToDisplay.Item(i)
            Dim newtextblock As New TextBlock
            Dim dir_txt As String
            ' Files show their name with the extension put back in normal weight, while folders
            ' show in bold.
            If current.Type <> "folder" Then

                dir_txt = current.Title & "." & current.Type
                newtextblock.FontWeight = FontWeights.Normal
            Else
                dir_txt = current.Title
                newtextblock.FontWeight = FontWeights.Bold
            End If

            newtextblock.Text = dir_txt
            newtextblock.FontSize = 22
            newtextblock.Width = 380
            newtextblock.MaxHeight = 60
            newtextblock.TextWrapping = TextWrapping.Wrap
            newtextblock.Margin = New Thickness(5, 10, 0, 10)

            Dim fileicon As Grid
            fileicon = GetFileTypeIcon(current.Type)

            FileTypeAndFileName = New StackPanel
            FileTypeAndFileName.Orientation = Orientation.Horizontal
            FileTypeAndFileName.Children.Add(fileicon)
            FileTypeAndFileName.Children.Add(newtextblock)
            ' The icon and the name get separate tap handlers: the icon groups rows by colour, and
            ' the name opens the entry.
            AddHandler fileicon.Tap, AddressOf FileTypeIcon_clicked
            AddHandler newtextblock.Tap, AddressOf FileNameContainer_Tap
            listViewList.Items.Add(FileTypeAndFileName)
        Next
    End Sub


#End Region
#Region "Deals with the colored filetype icon at the left of the filename"
    ''' <summary>
    ''' Returns a 48x48 grid whose background colour encodes the file type. The match ignores case,
    ''' and unlisted types get the phone accent brush.
    ''' </summary>
    Private Function GetFileTypeIcon(ByVal FileType As String) As Grid
        Dim containerForIcon As New Grid
        containerForIcon.Width = 48
        containerForIcon.Height = 48

        containerForIcon.Margin = New Thickness(5, 10, 15, 10)
        ' Folders get an orange background plus a child grid painted with a folder image.
        If FileType.ToLowerInvariant = "folder" Then
            Dim IconColour As SolidColorBrush = New SolidColorBrush(Colors.Orange)
            containerForIcon.Background = IconColour
            Dim ImageBrushForFileTypeIcon As New ImageBrush
            ImageBrushForFileTypeIcon.ImageSource = New BitmapImage(New Uri("Images/appbar.folder.rest.png", UriKind.Relative))
            ImageBrushForFileTypeIcon.Stretch = Stretch.None
            Dim containerforicon2 As New Grid
            containerforicon2.Background = ImageBrushForFileTypeIcon
            containerForIcon.Children.Add(containerforicon2)
        Else
            Dim IconColour As SolidColorBrush
            Select Case FileType.ToLowerInvariant
                Case "docx", "doc", "txt"
                    IconColour = New SolidColorBrush(Color.FromArgb(&HFF, &H19, &H1C, &H8D))

                Case "ppt", "pptx"
                    IconColour = New SolidColorBrush(Color.FromArgb(&HFF, &HF8, &H4D, &H21))
                Case "xls", "xlsx"
                    IconColour = New SolidColorBrush(Color.FromArgb(&HFF, &H31, &H83, &H21))
                Case "pdf"
                    IconColour = New SolidColorBrush(Color.FromArgb(&HFF, &HE3, &H1E, &H27))
                Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                    IconColour = New SolidColorBrush(Colors.Magenta)
                Case "mp3", "mp4", "wmv", "wma", "wav"
                    IconColour = New SolidColorBrush(Colors.Purple)
                Case "folder"
                    IconColour = New SolidColorBrush(Colors.Orange)
                Case Else
                    IconColour = Application.Current.Resources("PhoneAccentBrush")
            End Select
            containerForIcon.Background = IconColour
        End If

        Return containerForIcon
    End Function


    ''' <summary>
    ''' Rows whose icon colour matches the tapped icon keep the normal margin, and all others are
    ''' pushed right by 35. Grouping goes by colour, so types that share one, such as doc and txt or
    ''' all unknown types, group together.
    ''' </summary>
    Private Sub FileTypeIcon_clicked(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)

        Dim TappedIcon As Grid = CType(sender, Grid)
        Dim IconColor As SolidColorBrush = CType(TappedIcon.Background, SolidColorBrush)
        ' Colours are compared as strings, and each icon background is cast to SolidColorBrush.
        Dim colorofelement As String = IconColor.Color.ToString
        For i As Integer = 0 To listViewList.Items.Count - 1
            Dim filetypeplusfilename As StackPanel = CType(listViewList.Items(i), StackPanel)
            Dim containerforicon As Grid = CType(filetypeplusfilename.Children(0), Grid)
            Dim CurrentColour As SolidColorBrush = CType(containerforicon.Background, SolidColorBrush)
            If CurrentColour.Color.ToString = colorofelement Then
                containerforicon.Margin = New Thickness(5, 10, 15, 10)
                Continue For
            End If
            containerforicon.Margin = New Thickness(35, 10, 15, 10)
        Next
    End Sub
#End Region
#Region "Intialize downloading process"
    Private Sub FileNameContainer_Tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)


        ' Relies on the tap having already selected the row. The selected index then picks the
        ' matching DocTile.
        Dim index As Integer = listViewList.SelectedIndex
        Dim ThisDoc As DocTile = ListOfDocs.Item(index)
        If ThisDoc.Type = "folder" Then
            ' The field must be set before loading, because Process builds the child addresses
            ' from it.
            url = ThisDoc.url.ToString
            loadwebpage(url)
        Else
            DownloadthisDoc(ThisDoc)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Opens the file's address in the phone's web browser, which then deals with the file.
    ''' </summary>
    Private Sub DownloadthisDoc(ByVal ThisDoc As DocTile)

        Dim PathUri As Uri
        PathUri = ThisDoc.url
        Dim wbt As New WebBrowserTask
        wbt.Uri = PathUri
        wbt.Show()

    End Sub
    Private Sub goup_click(sender As Object, e As EventArgs)
        url = url.TrimEnd("/"c)
        If url.LastIndexOf("/") > 7 Then
            url = url.Substring(0, url.LastIndexOf("/") + 1)
            If IsValidUrl(url) = True Then
                loadwebpage(url)
            End If
        Else
            ' At the root there is nothing above; the slash goes back on for Process.
            url &= "/"
        End If
    End Sub
    Public Function IsValidUrl(ByVal url As String) As Boolean

        ' The pattern is not anchored, so any string that contains a matching address passes.
        Return New Regex("http(s)?://([\w-]+\.)+[\w-]+(/[\w- ./?%&=]*)?").IsMatch(url)

    End Function
    Private Sub refresh_click(sender As Object, e As EventArgs)
        If IsValidUrl(url) = True Then
            loadwebpage(url)
        End If
    End Sub

    Private Sub GetHostURL(ByVal HostName As String)

        Using isolatedStorage = IsolatedStorageFile.GetUserStoreForApplication()
            ' The host file sits in the UserPC folder, named after the host.
            Dim haveHostPath As Boolean = isolatedStorage.FileExists("UserPC/" + HostName + ".txt")
            If haveHostPath = True Then
                Try
                    Using reader As StreamReader = New StreamReader(isolatedStorage.OpenFile("UserPC/" & HostName & ".txt", FileMode.Open, FileAccess.Read))
                        ' Only the first line is read, and the listing suffix is stripped so the
                        ' root folder page is loaded instead.
                        rooturl = reader.ReadLine
                        rooturl = rooturl.Replace("~files.lst?recursive", "")
                        url = rooturl
                    End Using
                Catch ex As IsolatedStorageException
                    MessageBox.Show(ex.Message, "Couldn't read saved server information", MessageBoxButton.OK)
                End Try
            End If

        End Using

    End Sub

    Private Sub ApplicationBarIconButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Resets the field as well, so later go-up and refresh actions start from the root.
    ''' </summary>
    Private Sub home_Click(sender As Object, e As EventArgs)
        url = rooturl
        loadwebpage(url)
    End Sub
End Class
