' Browses a directory listing served over HTTP and shows it as a tappable list on a phone page. On
' load, the saved host name is read from application settings, the root URL is read from a text
' file in isolated storage, and the root page is downloaded asynchronously. Each downloaded page
' is cut down to its table, each link line becomes a DocTile in ListOfDocs, and the list view is
' rebuilt from that list in the same order. Tapping a folder downloads its page through the same
' flow, tapping a file opens it in the phone's browser, and the other handlers go up, refresh or
' return to the root.
Imports System.Net
Imports System.IO
Imports System.Net.WebRequestMethods
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Tasks
Imports Microsoft.Phone.Shell
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.IO.IsolatedStorage
Imports System.Environment
Imports System.Xml
Imports System.Xml.Linq
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Partial Public Class LargeServer
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' URL of the directory being shown. Process appends raw link text to it, so it is expected to
    ''' end with "/".
    ''' </summary>
    Dim url As String = ""
    ''' <summary>
    ''' Root directory URL read by GetHostURL; stays empty if no saved file was found.
    ''' </summary>
    Dim rooturl As String = ""
    ''' <summary>
    ''' Host name read from settings; it also names the stored file "UserPC/&lt;HostName&gt;.txt".
    ''' </summary>
    Dim HostName As String = ""
    ''' <summary>
    ''' Entries of the current directory, in the same order as the list view items, so a list index
    ''' picks the matching DocTile.
    ''' </summary>
    Dim ListOfDocs As New List(Of DocTile)
    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The order matters: loadsettings must fill rooturl before the first download. Otherwise
    ''' loadwebpage receives an empty string and shows the invalid URL message.
    ''' </summary>
    Private Sub PhoneApplicationPage_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        loadsettings()
        loadwebpage(rooturl)
    End Sub
    ''' <summary>
    ''' Reads the host name first and then the root URL from its file. When the setting is missing,
    ''' rooturl stays empty.
    ''' </summary>
    Private Sub loadsettings()
        Dim appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If appSettings.Contains("HugeServer") Then
            HostName = TryCast(IsolatedStorageSettings.ApplicationSettings("HugeServer"), String)
            Me.GetHostURL(HostName)
        Else
            MessageBox.Show("The isolatedstorage does not contain any saved server information, you may try add it again.", "Couldn't load saved settings", MessageBoxButton.OK)
        End If
    End Sub
    ''' <summary>
    '''Downloading of directories are done asynchronously
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub wc_DownloadStringCompleted(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)

        ' Stops the busy indicator that loadwebpage started, whether the download failed or
        ' succeeded.
        Progressbar1.IsIndeterminate = False
        If e.Error IsNot Nothing Then ''HFS returned an error
            MessageBox.Show(e.Error.Message, "An error occured when downloading directories from server", MessageBoxButton.OK)
        Else ''HFS returned something
            currentdir.Text = url.Replace(rooturl, HostName & "/").ToLowerInvariant
            Dim source As String = e.Result
            ' Skips a fixed number of characters past the table tag. If "<table " is missing,
            ' IndexOf returns -1, giving 162, which the check below rejects.
            Dim FromLocation As Integer = source.IndexOf("<table ") + 163
            Dim ToLocation As Integer = source.IndexOf("</table>")
            ' Needs the table tag after position 0 and a closing tag after the cut point.
            ' Otherwise the page is treated as having no listing.
            If FromLocation > 163 And ToLocation > FromLocation Then ''source contains valid Listing
                source = source.Substring(FromLocation, ToLocation - FromLocation)
                ProcessSource(source)
                If Not ListOfDocs Is Nothing Then Populate_ListView(ListOfDocs)
            Else
                MessageBox.Show("Has the directory been removed from HFS since it was last visited?", "Empty directory", MessageBoxButton.OK)
                ' The root is reloaded only from another folder, so a root without a listing
                ' shows the message once.
                If url <> rooturl Then
                    url = rooturl
                    loadwebpage(rooturl)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ListOfDocs from scratch for each page, one entry per line that holds a link, so
    ''' entries from the previous directory never remain.
    ''' </summary>
    Private Sub ProcessSource(ByVal Source As String)
        ListOfDocs.Clear()
        '<a href="Favourites/" to <a href="17-01-2012 12.png"></a>

        Dim myStrReader As New IO.StringReader(Source)
        Do While True
            Dim aLine As String = myStrReader.ReadLine
            If aLine Is Nothing Then Exit Do
            ' Lines of 10 characters or fewer, and lines without a link, are skipped.
            If aLine.Length > 10 And aLine.Contains("<a href") Then
                '<a href="http://localhost:8080/small/Favourites/" to <a href="17-01-2012 12.png"
                ProcessALine(aLine)
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Takes the href value. The 9 skips the text `&lt;a href="`, and the extra -1 drops the
    ''' closing quote. For example, `&lt;a href="docs/"&gt;` yields "docs/".
    ''' </summary>
    Private Sub ProcessALine(ByVal aLine As String)
        Dim FromLocation As Integer = aLine.IndexOf("<a href") + 9
        Dim ToLocation As Integer = aLine.IndexOf(">", FromLocation)

        ' A missing "<a href" would give 8, so more than 8 means it was found. The branch fails
        ' when no ">" follows or the value is empty.
        If FromLocation > 8 And ToLocation > FromLocation Then ''the line has a directoryname
            Dim newdir As String = aLine.Substring(FromLocation, ToLocation - FromLocation - 1)
            Process(newdir)
        Else
            MessageBox.Show("Has the directory been removed from HFS since it was last visited?", "Empty directory", MessageBoxButton.OK)
            url = rooturl
            loadwebpage(rooturl)
        End If
    End Sub
    ''' <summary>
    ''' The parameter hides the url field, so assignments here do not change the field. The caller
    ''' sets the field before calling.
    ''' </summary>
    Private Sub loadwebpage(ByVal url As String)
        If IsValidUrl(url) Then
            Progressbar1.IsIndeterminate = True
            ' A new WebClient is created for each request. Its completion handler does all the
            ' parsing and display.
            Dim wc As New WebClient()
            AddHandler wc.DownloadStringCompleted, AddressOf wc_DownloadStringCompleted
            wc.DownloadStringAsync(New Uri(url, UriKind.Absolute))
        Else
            MessageBox.Show("This is related to the host IP. You may delete the server and then add it again. You can report this error to support@fileapp.example if you want.", "Invalid URL", MessageBoxButton.OK)
            url = rooturl
            ' The fallback runs only if rooturl itself passes validation, which keeps an invalid
            ' root from recursing without end.
            If IsValidUrl(rooturl) Then loadwebpage(rooturl)
        End If
    End Sub
    ''' <summary>
    ''' The decoded text gives the title and type, while the raw, still-encoded text is appended to
    ''' url to build the link.
    ''' </summary>
    Private Sub Process(ByVal Line As String)
        'Documents/HFS_CHANGE_LOG.pdf</a></td></tr><tr><td>17.4 KB</td><td>23-02-2012 09:21</td><td>&nbsp;</td><td></td></tr>
        Dim DecodedLine As String = System.Net.HttpUtility.UrlDecode(Line)
        Dim newDoc As New DocTile
        ' A trailing "/" marks a folder. Its title drops the slash, and its stored URL keeps it.
        If DecodedLine.EndsWith("/") Then
            newDoc.Title = DecodedLine.TrimEnd("/")
            newDoc.Type = "folder"
        Else
            ' Splits at the last dot. For example, "report.v2.pdf" gives title "report.v2" and
            ' type "pdf". A name with no dot, or whose only dot is at position 0 (".hidden"), gets
            ' "unknowntype".
            If DecodedLine.LastIndexOf(".") > 0 Then
                newDoc.Title = DecodedLine.Substring(0, DecodedLine.LastIndexOf("."))
                newDoc.Type = DecodedLine.Substring(DecodedLine.LastIndexOf(".") + 1)
            Else
                newDoc.Title = DecodedLine
                newDoc.Type = "unknowntype"
            End If
        End If
        newDoc.url = New Uri(url & Line, UriKind.Absolute)
        ListOfDocs.Add(newDoc)
    End Sub
    ''' <summary>
    ''' Each item is a horizontal panel holding the colour icon and then the name.
    ''' FileTypeIcon_clicked relies on the icon being child 0.
    ''' </summary>
    Private Sub Populate_ListView(ByVal ListOfDocsToDisplay As List(Of DocTile))
        listViewList.Items.Clear()
        For x As Integer = 0 To ListOfDocsToDisplay.Count - 1
            Dim NewDoc As DocTile = ListOfDocsToDisplay(x)
            Dim TextBlock As New TextBlock()
            Dim TextName As String

            ' Files show their extension again. Folders are shown in bold without the trailing
            ' slash.
            If NewDoc.Type <> "folder" Then
                TextName = NewDoc.Title & "." & NewDoc.Type ''files
                TextBlock.FontWeight = FontWeights.Normal
            Else
                TextName = NewDoc.Title
                TextBlock.FontWeight = FontWeights.Bold ''folders
            End If

            TextBlock.Text = TextName
            TextBlock.FontSize = 22
            TextBlock.Width = 380
            TextBlock.MaxHeight = 60
            TextBlock.TextWrapping = TextWrapping.Wrap
            TextBlock.Margin = New Thickness(5, 10, 0, 10)


            Dim FileTypeColour As Grid = GetFileTypeIcon(NewDoc.Type)
            Dim Container As New StackPanel
            Container.Orientation = Orientation.Horizontal
            Container.Children.Add(FileTypeColour)
            Container.Children.Add(TextBlock)
            AddHandler FileTypeColour.Tap, AddressOf FileTypeIcon_clicked
            AddHandler TextBlock.Tap, AddressOf FileNameContainer_Tap
            listViewList.Items.Add(Container)
        Next
    End Sub

    ''' <summary>
    ''' Builds a 48x48 square coloured by the lower-cased type. Folders get an orange square with
    ''' the folder image on top. Unlisted types use the phone accent colour.
    ''' </summary>
    Private Function GetFileTypeIcon(ByVal FileType As String) As Grid
        Dim FileTypeicon As New Grid
        FileTypeicon.Width = 48
        FileTypeicon.Height = 48
        FileTypeicon.Margin = New Thickness(5, 10, 15, 10)
        Dim thefiletype As String = FileType.ToLowerInvariant
        If thefiletype = "folder" Then
            Dim backcolour As New SolidColorBrush(Colors.Orange)
            FileTypeicon.Background = backcolour
            Dim newimage As New ImageBrush
            newimage.ImageSource = New BitmapImage(New Uri("Images/appbar.folder.rest.png", UriKind.Relative))
            newimage.Stretch = Stretch.None
            Dim frontimage As New Grid
            frontimage.Background = newimage
            FileTypeicon.Children.Add(frontimage)
        Else
            Dim thecolourname As SolidColorBrush
            Select Case thefiletype
                Case "docx", "doc", "txt"
                    thecolourname = New SolidColorBrush(Color.FromArgb(255, 25, 28, 141))
                Case "ppt", "pptx"
                    thecolourname = New SolidColorBrush(Color.FromArgb(255, 248, 77, 33))
                Case "xls", "xlsx"
                    thecolourname = New SolidColorBrush(Color.FromArgb(255, 49, 131, 33))
                Case "pdf"
                    thecolourname = New SolidColorBrush(Color.FromArgb(255, 227, 30, 39))
                Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                    thecolourname = New SolidColorBrush(Colors.Magenta)
                Case "mp3", "mp4", "wmv", "wma", "wav"
                    thecolourname = New SolidColorBrush(Colors.Purple)
                Case "folder"
                    thecolourname = New SolidColorBrush(Colors.Orange)
                Case Else
                    thecolourname = CType(Application.Current.Resources("PhoneAccentBrush"), SolidColorBrush)
            End Select
            FileTypeicon.Background = thecolourname
        End If
        Return FileTypeicon
    End Function
    ''' <summary>
    ''' Compares each item's icon colour with the tapped icon's colour. Items of a different colour
    ''' are indented to a left margin of 35, and matching ones return to 5, so all items of one
    ''' colour group stand out.
    ''' </summary>
    Private Sub FileTypeIcon_clicked(ByVal sender As System.Object, ByVal e As System.Windows.Input.GestureEventArgs)
        'This function will toggle the other icons margin based on the colour of the clicked icon.
        Dim clicked As Grid = CType(sender, Grid)
        Dim clickedBackground As SolidColorBrush = CType(clicked.Background, SolidColorBrush)
        Dim clickedColourString As String = clickedBackground.Color.ToString
        For r As Integer = 0 To listViewList.Items.Count - 1
            Dim CurrentListItem As StackPanel = CType(listViewList.Items(r), StackPanel)
            Dim CurrentListObject As Grid = CType(CurrentListItem.Children(0), Grid)
            Dim CurrentColour As SolidColorBrush = CType(CurrentListObject.Background, SolidColorBrush)
            If CurrentColour.Color.ToString <> clickedColourString Then
                CurrentListObject.Margin = New Thickness(35, 10, 15, 10)
            Else
                CurrentListObject.Margin = New Thickness(5, 10, 15, 10)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Relies on the list view index matching ListOfDocs, since Populate_ListView adds items in
    ''' list order.
    ''' </summary>
    Private Sub FileNameContainer_Tap(ByVal sender As System.Object, ByVal e As System.Windows.Input.GestureEventArgs)
        'on tap of the container
        Dim SelectedItem As Integer = listViewList.SelectedIndex
        Dim ChosenDoc As DocTile = ListOfDocs.Item(SelectedItem)
        If ChosenDoc.Type = "folder" Then
            ' Folder URLs end with "/", so this also leaves url ready for Process and goup_click.
            url = ChosenDoc.url.ToString
            loadwebpage(url)
        Else 'If it is a doc
            DownloadthisDoc(ChosenDoc)
        End If
    End Sub

    ''' <summary>
    ''' Hands the file's URL to the phone's web browser, which opens or downloads it outside this
    ''' page.
    ''' </summary>
    Private Sub DownloadthisDoc(ByVal ThisDoc As DocTile)
        Dim TheTargetUri As Uri = ThisDoc.url
        Dim webTask As New WebBrowserTask()
        webTask.Uri = TheTargetUri
        webTask.Show()
    End Sub
    Private Sub goup_click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Drops the trailing slash so that the last "/" found is the one before the current
        ' folder's name.
        url = url.TrimEnd("/")
        If url.LastIndexOf("/") > 7 Then
            url = url.Substring(0, url.LastIndexOf("/") + 1)
            If IsValidUrl(url) Then
                loadwebpage(url)
            End If
        Else
            ' At the root there is nothing above; the slash goes back on for Process.
            url &= "/"
        End If
    End Sub
    Public Function IsValidUrl(ByVal url As String) As Boolean
        ' The pattern is not anchored, so a matching substring is enough. The host part needs at
        ' least one dot, so a dotted name or IP passes and a bare single-word host does not.
        Dim reg As New Regex("http(s)?://([\w-]+\.)+[\w-]+(/[\w- ./?%&=]*)?")
        Return reg.IsMatch(url)
    End Function
    Private Sub refresh_click(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsValidUrl(url) Then
            loadwebpage(url)
        End If
    End Sub
    ''' <summary>
    ''' Reads the first line of the host's file as the root URL and sets both rooturl and url, so
    ''' the first load and later navigation start at the same place.
    ''' </summary>
    Private Sub GetHostURL(ByVal HostName As String)
        '' Get the user's local folder.
        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
            ' Data is stored in the special isolated storage, in a folder 
            ' called "UserPC".
            If isoStore.FileExists("UserPC/" + HostName + ".txt") Then
                ' Only isolated storage errors are caught and reported. rooturl then stays as it
                ' was.
                Try
                    ' Read the data.
                    Using InputStream As New StreamReader(isoStore.OpenFile("UserPC/" & HostName & ".txt", FileMode.Open, FileAccess.Read))
                        rooturl = InputStream.ReadLine
                        '' The URL saved in the text file is "~files.lst?recursive" appended. "~files.lst?recursive returns a listing of files in xml" form. We don't want this.
                        rooturl = rooturl.Replace("~files.lst?recursive", "")
                        '' Workaround for now. rooturl is provided in the text file as {rooturl}~files.lst?recursive
                        url = rooturl
                    End Using

                Catch ex As IsolatedStorageException
                    MessageBox.Show(ex.Message, "Couldn't read saved server information", MessageBoxButton.OK)
                End Try
            Else
                ' The file for this PC was not found.

            End If
        End Using
    End Sub
    Private Sub ApplicationBarIconButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Resets the current directory to the root and downloads it again.
    ''' </summary>
    Private Sub home_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        url = rooturl
        loadwebpage(url)
    End Sub
End Class
