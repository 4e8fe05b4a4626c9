' Fetches a plain-text list of file URLs from a host whose address was saved earlier, sorts the
' files by extension and shows them as tiles that open each file in the phone browser when tapped.
' On load the page reads the pinned host name, the folder-view threshold and the host's URL from
' storage, then starts an asynchronous download. When the download completes, each line becomes a
' DocTile that is added to the full list and to exactly one per-kind list. The page then either
' lists every file directly or shows seven category tiles, depending on the file count. Category
' taps and refreshes rebuild TileListBox, and ListDisplayed maps list positions back to files.
Imports System.Net
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Partial Public Class LiveTileHandler
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' Settings key used to find the stored address file "UserPC/&lt;PinedHost&gt;.txt".
    ''' </summary>
    Dim PinedHost As String
    ''' <summary>
    ''' Holds the first line of that file; it is validated as an http(s) URL and downloaded, so it
    ''' is a full address rather than a bare IP.
    ''' </summary>
    Dim PinedHostIP As String
    Dim ListOfHost As List(Of Host) = New List(Of Host)()

    Dim NumberOfFiles As Integer                            'get this number to decide whether use the folder-thing or just tiles.
    Dim FldVwLimit As Integer                               'set max number of tiles to display directly, instead of making folder like and create another listbox everytime.
    Dim ListOfAllDocs As List(Of DocTile) = New List(Of DocTile)()
    Dim WordDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim ExcelDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim PPTDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim PDFDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim ImagesDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim MediaDocList As List(Of DocTile) = New List(Of DocTile)()
    Dim OtherDocList As List(Of DocTile) = New List(Of DocTile)()
    ''' <summary>
    ''' Holds the same list instances as the seven fields above, in folder order, so clearing
    ''' through it empties those fields.
    ''' </summary>
    Dim ListOfDocLists As List(Of List(Of DocTile)) = New List(Of List(Of DocTile)) From {WordDocList, ExcelDocList, PPTDocList, PDFDocList, ImagesDocList, MediaDocList, OtherDocList}

    ''' <summary>
    ''' The list currently rendered after the hub tile; Tile_Tapped indexes into it by list
    ''' position.
    ''' </summary>
    Dim ListDisplayed As List(Of DocTile) = New List(Of DocTile)()

    Public Sub New()

        ' Builds the XAML tree, including TileListBox, which every populate method writes into.
        Me.InitializeComponent()

    End Sub

    Private Sub PhoneApplicationPage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Runs on every Loaded event, so each visit to the page reloads settings and downloads the
        ' list again.
        Dim userStoreSettings = IsolatedStorageSettings.ApplicationSettings
        ' The indexer throws if "PinedHost" was never saved or was reset, so it is read only when
        ' present; without it LoadFileList reports an invalid address.
        If userStoreSettings.Contains("PinedHost") Then PinedHost = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost"), String)
        ' The host name must be set first because LoadUserSettings builds the file path from it.
        LoadUserSettings()
    End Sub

    Private Sub LoadUserSettings()
        Dim userStoreSettings = IsolatedStorageSettings.ApplicationSettings
        If userStoreSettings.Contains("FldVwLimit") Then
            ' The limit is stored as text and converted with CInt, so the saved value must be a
            ' numeric string.
            FldVwLimit = CInt(TryCast(IsolatedStorageSettings.ApplicationSettings("FldVwLimit"), String))
        Else
            'If user hasn't set anything then default Fldr-Vw-Limit is this value
            FldVwLimit = 50
        End If
        Using IsoStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
            ' If the file is absent, PinedHostIP is left unchanged; on first load it is still
            ' Nothing, so LoadFileList shows the invalid-address message.
            If IsoStorageFile.FileExists("UserPC/" & PinedHost & ".txt") Then
                Try
                    Using ReadStoredHostIP = New StreamReader(IsoStorageFile.OpenFile("UserPC/" & PinedHost & ".txt", FileMode.Open, FileAccess.Read))
                        ' Only the first line is used as the address; any further lines are
                        ' ignored.
                        PinedHostIP = ReadStoredHostIP.ReadLine()
                    End Using
                Catch e As IsolatedStorageException
                    MessageBox.Show(e.Message, "An IsolatedStorage-related error occured", MessageBoxButton.OK)
                End Try
            End If
        End Using
        ' Called after the address is read so the download uses the current value.
        LoadFileList()
    End Sub

    Private Sub LoadFileList()
        ' The result comes back later through wc_OpenReadCompleted; nothing is shown until then.
        If IsValidUrl(PinedHostIP) Then
            Dim wc = New WebClient()
            AddHandler wc.OpenReadCompleted, AddressOf wc_OpenReadCompleted
            wc.OpenReadAsync(New Uri(PinedHostIP))
        Else
            MessageBox.Show("You can report this to the developer: developer@mail.example", "Invalid host IP address", MessageBoxButton.OK)
        End If

    End Sub

    Private Sub ClearAllFilesList()
        ' Walks the shared list instances, so the seven per-kind fields are emptied in place
        ' rather than replaced.
        For Index = 0 To ListOfDocLists.Count - 1
            ListOfDocLists(Index).Clear()
        Next
    End Sub
    'Regular expression to validate a URL
    Public Function IsValidUrl(url As String) As Boolean
        ' The pattern is not anchored, so any string that merely contains an http(s) URL passes.
        ' A missing address fails.
        If String.IsNullOrEmpty(url) Then Return False
        Return New Regex("http(s)?://([\w-]+\.)+[\w-]+(/[\w- ./?%&=]*)?").IsMatch(url)
    End Function


    Private Sub wc_OpenReadCompleted(sender As Object, e As OpenReadCompletedEventArgs)
        ' Reset even on error, so a failed download leaves a count of zero for the live tile.
        NumberOfFiles = 0
        If e.[Error] IsNot Nothing Then
            MessageBox.Show(e.[Error].Message, "Has the IP address of your PC changed since the last time you use this App?", MessageBoxButton.OK)
        Else
            ' Both the full list and the per-kind lists are emptied as each list arrives, so a
            ' refresh, even one made before the last list came, doesn't duplicate entries.
            ListOfAllDocs.Clear()
            ClearAllFilesList()
            Using streamResult As Stream = e.Result
                Using sr As StreamReader = New StreamReader(streamResult)
                    Dim Line As String
                    ' Reads until the stream is exhausted; each line counts as one file, whatever
                    ' its content.
                    While sr.Peek() >= 0
                        Line = sr.ReadLine()
                        NumberOfFiles += 1
                        ' Each line must be an absolute URI, because Process builds a Uri from it
                        ' with UriKind.Absolute.
                        Process(Line)
                    End While
                End Using
            End Using

            UpdateThisTile()
            ' With the default limit of 50, 49 files are shown directly and 50 or more are grouped
            ' into category tiles.
            If NumberOfFiles < FldVwLimit Then
                Populate_TileView(ListOfAllDocs)
            Else
                Populate_FolderTiles()
            End If
        End If
    End Sub

    'Why? People would normally browse pics or media files according to folders, not to mix everything into one base: videos with docs..
    'Rather, they would separate their stuff into different folders? E.g. don't mix doc and videos together...?
    Private Sub Populate_FolderTiles()
        ' No refresh hub tile is added here, so this view has only the seven category tiles.
        TileListBox.Items.Clear()

        ' Index order must match SolidColorBrushes and NumberOfFilesInFolder, and each title must
        ' also match a Case in FolderHub_Click and an icon named "/FileTypeIcons/<Title>.png".
        Dim FolderTitles As List(Of String) = New List(Of String) From {"Word", "Excel", "PPT", "PDF", "Images", "Media", "Others"}
        'Colours is now my own design - follows Windows Phone UI design method: http://design.windowsphone.com/en-US/colors
        Dim SolidColorBrushes As List(Of SolidColorBrush) = New List(Of SolidColorBrush) From {New SolidColorBrush(Color.FromArgb(255, 25, 28, 141)),  'MS Word PCie FileExtension
                                                                                                  New SolidColorBrush(Color.FromArgb(255, 49, 131, 33)),  'MS Excel PCie FileExtension
                                                                                                  New SolidColorBrush(Color.FromArgb(255, 248, 77, 33)),  'MS PPT-o PCie FileExtension
                                                                                                  New SolidColorBrush(Color.FromArgb(255, 227, 30, 39)),  'MS PDF PCie FileExtension
                                                                                                  New SolidColorBrush(Colors.Magenta),            'Images
                                                                                                  New SolidColorBrush(Colors.Purple),             'Media
                                                                                                  CType(Application.Current.Resources("PhoneAccentBrush"), SolidColorBrush)}
        Dim NumberOfFilesInFolder As List(Of Integer) = New List(Of Integer) From {WordDocList.Count, ExcelDocList.Count, PPTDocList.Count,
            PDFDocList.Count, ImagesDocList.Count, MediaDocList.Count, OtherDocList.Count}


        For Index = 0 To FolderTitles.Count - 1
            Dim HubFolderTile = New HubTile()
            HubFolderTile.Title = FolderTitles(Index)
            ' For example, three Word files give "Tap this tile to see all your 3 Word documents."
            HubFolderTile.Message = "Tap this tile to see all your " & NumberOfFilesInFolder(Index) & " " & FolderTitles(Index) & " documents."
            HubFolderTile.Source = New BitmapImage(New Uri("/FileTypeIcons/" & FolderTitles(Index) & ".png", UriKind.Relative))
            HubFolderTile.Background = SolidColorBrushes(Index)
            AddHandler HubFolderTile.Tap, AddressOf FolderHub_Click
            TileListBox.Items.Add(HubFolderTile)
        Next
    End Sub

    Private Sub FolderHub_Click(sender As Object, e As System.Windows.Input.GestureEventArgs)
        Dim iHub As HubTile = CType(sender, HubTile)
        ' The tile's title is the only link back to its category, so it selects the list to show.
        Dim TappedHubTitle As String = iHub.Title

        Select Case TappedHubTitle
            Case "Word"
                Populate_TileView(WordDocList)
            Case "Excel"
                Populate_TileView(ExcelDocList)
            Case "PPT"
                Populate_TileView(PPTDocList)
            Case "PDF"
                Populate_TileView(PDFDocList)
            Case "Images"
                Populate_TileView(ImagesDocList)
            Case "Media"
                Populate_TileView(MediaDocList)
            Case "Others"
                Populate_TileView(OtherDocList)
            Case Else
                MessageBox.Show("This shouldn't have happened. Please report to the developer developer@mail.example", "Couldn't determine the file type", MessageBoxButton.OK)
        End Select
    End Sub

    Private Sub Process(Line As String)
        ' Takes the text after the last "/" and URL-decodes it; for example,
        ' ".../My%20Report.v2.docx" becomes "My Report.v2.docx".
        Dim DocName As String = HttpUtility.UrlDecode(Line.Substring(Line.LastIndexOf("/") + 1))
        Dim DocFile As DocTile = New DocTile()
        ' Splits at the last dot, giving title "My Report.v2" and type "docx"; a name with no dot,
        ' or whose only dot is its first character such as ".profile", keeps the whole name as its
        ' title and becomes "unknowntype".
        If DocName.LastIndexOf(".") > 0 Then
            DocFile.Title = DocName.Substring(0, DocName.LastIndexOf("."))
            DocFile.Type = DocName.Substring(DocName.LastIndexOf(".") + 1)
        Else
            DocFile.Title = DocName
            DocFile.Type = "unknowntype"
        End If
        DocFile.url = New Uri(Line, UriKind.Absolute)

        ' Matching ignores case, so "PDF" and "pdf" land in the same list; "txt" is grouped with
        ' Word files.
        Select Case DocFile.Type.ToLowerInvariant
            Case "docx", "doc", "txt"
                WordDocList.Add(DocFile)
            Case "ppt", "pptx"
                PPTDocList.Add(DocFile)
            Case "xls", "xlsx"
                ExcelDocList.Add(DocFile)
            Case "pdf"
                PDFDocList.Add(DocFile)
            Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                ImagesDocList.Add(DocFile)
            Case "mp3", "mp4", "wmv", "wma", "wav"
                MediaDocList.Add(DocFile)
            Case Else
                OtherDocList.Add(DocFile)
        End Select
        ' Every file goes into the full list as well as one per-kind list, so the flat view and
        ' the folder counts agree.
        ListOfAllDocs.Add(DocFile)
    End Sub

    Private Sub Populate_TileView(ListOfDocsToDisplay As List(Of DocTile))
        TileListBox.Items.Clear()
        ' The refresh hub tile always occupies list position 0, which is why Tile_Tapped subtracts
        ' one.
        AddHubTile()

        Dim DocFile As DocTile
        Dim DocType As TextBlock
        Dim DocTitle As TextBlock

        For Index = 0 To ListOfDocsToDisplay.Count - 1
            DocFile = ListOfDocsToDisplay(Index)
            Dim Tile As Grid = New Grid()

            DocTitle = New TextBlock()
            DocType = New TextBlock()
            DocTitle.Foreground = New SolidColorBrush(Colors.White)
            DocType.Foreground = New System.Windows.Media.SolidColorBrush(Colors.White)
            DocTitle.TextWrapping = TextWrapping.Wrap
            DocTitle.VerticalAlignment = VerticalAlignment.Stretch
            DocTitle.Margin = New Thickness(8, 2, 0, 0)
            DocType.VerticalAlignment = VerticalAlignment.Bottom
            DocType.Margin = New Thickness(8, 0, 0, 0)
            DocTitle.Text = DocFile.Title
            DocTitle.FontSize = 24
            DocTitle.MaxHeight = 135

            ' The extension groups mirror Process; unmatched types show their extension in upper
            ' case and get no background colour.
            Select Case DocFile.Type.ToLowerInvariant
                Case "docx", "doc", "txt"
                    DocType.Text = "WORD"
                    Tile.Background = New SolidColorBrush(Color.FromArgb(255, 25, 28, 141))  'MS Word PCie FileExtension

                Case "ppt", "pptx"
                    DocType.Text = "POWERPOINT"
                    Tile.Background = New SolidColorBrush(Color.FromArgb(255, 248, 77, 33))  'MS PPT-o PCie FileExtension

                Case "xls", "xlsx"
                    DocType.Text = "EXCEL"
                    Tile.Background = New SolidColorBrush(Color.FromArgb(255, 49, 131, 33))  'MS Excel PCie FileExtension

                Case "pdf"
                    DocType.Text = "PDF"
                    Tile.Background = New SolidColorBrush(Color.FromArgb(255, 227, 30, 39))  'MS PDF PCie FileExtension

                Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                    DocType.Text = "IMAGE"
                    Tile.Background = New SolidColorBrush(Colors.Magenta)
                Case "mp3", "mp4", "wmv", "wma", "wav"
                    DocType.Text = "MEDIA"
                    Tile.Background = New SolidColorBrush(Colors.Purple)
                Case Else
                    DocType.Text = DocFile.Type.ToUpperInvariant
            End Select

            Tile.Children.Add(DocTitle)
            Tile.Children.Add(DocType)
            ' Every document tile shares one handler, which finds the file by the list's selected
            ' position rather than by the sender.
            AddHandler Tile.Tap, AddressOf Tile_Tapped
            TileListBox.Items.Add(Tile)
            ' Records which list is on screen so that later taps map positions into the right
            ' list.
            ListDisplayed = ListOfDocsToDisplay
        Next
    End Sub

    Private Sub AddHubTile()
        Dim HubTile = New HubTile()
        HubTile.Title = "Files"
        HubTile.Message = "Tap this tile to 'refresh' or the 'home' button below to go to the main UI."
        HubTile.Source = New BitmapImage(New Uri("/PCFileDownload;component/Images/tileback.png", UriKind.Relative))
        ' Tapping this tile triggers a fresh download through refresh_Click.
        AddHandler HubTile.Tap, AddressOf refresh_Click
        TileListBox.Items.Add(HubTile)
    End Sub

    Private Sub refresh_Click(sender As Object, e As EventArgs)
        ' The list is emptied at once, so stale tiles cannot be tapped while the new download is
        ' pending; the data lists are cleared only when the response arrives.
        TileListBox.Items.Clear()
        LoadFileList()
    End Sub

    Private Sub Tile_Tapped(sender As Object, e As System.Windows.Input.GestureEventArgs)
        Dim TileIndex = TileListBox.SelectedIndex
        ' Position 0 is the hub tile, so tapping the tile at position 3 opens ListDisplayed(2).
        Dim DocFile As DocTile = ListDisplayed(TileIndex - 1)
        Dim TargetFileUrl = DocFile.url
        ' Opens the file's URL in the system browser, which handles the download or viewing.
        Dim webBrowserTask = New Microsoft.Phone.Tasks.WebBrowserTask()
        webBrowserTask.Uri = TargetFileUrl
        webBrowserTask.Show()
    End Sub

    ''' <summary>
    ''' Shows the number of files just read on this page's start tile.
    ''' </summary>
    Private Sub UpdateThisTile()
        ' Picks the first pinned tile whose navigation URI contains this page's path; if none is
        ' pinned, nothing is updated.
        Dim ThisTile As ShellTile = ShellTile.ActiveTiles.FirstOrDefault(Function(tile) tile.NavigationUri.ToString().Contains("/LiveTileHandler.xaml"))
        If ThisTile IsNot Nothing Then
            ThisTile.Update(New StandardTileData With {.Count = NumberOfFiles})
        End If
    End Sub

    Private Sub HomeBtn_click(sender As Object, e As EventArgs)
        ' Downloads the list again without clearing the list box first, unlike refresh_Click.
        LoadFileList()
    End Sub

End Class
