Imports System
Imports System.ComponentModel
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Net
Imports System.Collections.Generic
Imports System.Windows.Media
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows.Media.Imaging
Imports Microsoft.Phone.Tasks


Partial Public Class LiveTileHandler_2
    Inherits PhoneApplicationPage
    Dim PinedHost As String
    Dim PinedHostIP As String
    Dim ListOfHost As New List(Of Host)
    Dim NumberOfFiles As Integer
    Dim FldVwLimit As Integer
    Dim ListOfAllDocs As New List(Of DocTile)

    'Create the list of each file type lists
    Dim WordDocList As New List(Of DocTile)
    Dim ExcelDocList As New List(Of DocTile)
    Dim PPTDocList As New List(Of DocTile)
    Dim PDFDocList As New List(Of DocTile)
    Dim ImagesDocList As New List(Of DocTile)
    Dim MediaDocList As New List(Of DocTile)
    Dim OtherDocList As New List(Of DocTile)
    Dim ListOfDocLists As New List(Of List(Of DocTile))

    Dim ListDisplayed As New List(Of DocTile)

    Public Sub New()
        'Create the collection of all the file types to use later
        With ListOfDocLists
            ' These are the same list objects as the fields, so clearing through ListOfDocLists
            ' empties WordDocList and the rest. All seven must be added here for ClearAllFilesList
            ' to reset them.
            .Add(WordDocList)
            .Add(ExcelDocList)
            .Add(PPTDocList)
            .Add(PDFDocList)
            .Add(ImagesDocList)
            .Add(MediaDocList)
            .Add(OtherDocList)
        End With


        InitializeComponent()
    End Sub

    Private Sub PhoneApplicationPage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim settings = IsolatedStorageSettings.ApplicationSettings
        ' TryCast gives Nothing if the stored value is not a String. The indexer throws if
        ' "PinedHost2" was never saved or was reset, so it is read only when present.
        If settings.Contains("PinedHost2") Then PinedHost = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost2"), String)


        LoadUserSettings()

    End Sub

    Private Sub LoadUserSettings()
        Dim settings = IsolatedStorageSettings.ApplicationSettings
        If settings.Contains("FldVwLimit") = True Then
            ' The limit is stored as a string and converted here. Without the setting, 50 is used.
            FldVwLimit = CInt(TryCast(IsolatedStorageSettings.ApplicationSettings("FldVwLimit"), String))
        Else
            FldVwLimit = 50
        End If
        Using file = IsolatedStorageFile.GetUserStoreForApplication()

            ' Only the first line of the host's file is read, as the address. If the file is
            ' missing, PinedHostIP keeps its previous value and LoadFileList reports an invalid
            ' address.
            If file.FileExists("UserPC/" & PinedHost & ".txt") Then
                Try
                    Using sr = New StreamReader(file.OpenFile("UserPC/" & PinedHost & ".txt", FileMode.Open, FileAccess.Read))
                        PinedHostIP = sr.ReadLine()
                    End Using
                Catch e As IsolatedStorageException
                    MessageBox.Show(e.Message, "An IsolatedStorage-related error occured", MessageBoxButton.OK)
                End Try
            End If

        End Using

        LoadFileList()
    End Sub

    Private Sub LoadFileList()
        If IsValidUrl(PinedHostIP) = True Then
            Dim client = New WebClient()
            AddHandler client.OpenReadCompleted, AddressOf wc_OpenReadCompleted
            client.OpenReadAsync(New Uri(PinedHostIP))
        Else
            MessageBox.Show("You can report this to the developer: developer@mail.example", "Invalid host IP address", MessageBoxButton.OK)
        End If

    End Sub
    Private Sub ClearAllFilesList()
        For i = 0 To ListOfDocLists.Count - 1
            ListOfDocLists.Item(i).Clear()
        Next
    End Sub


    Function IsValidUrl(url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        Dim regEx As New System.Text.RegularExpressions.Regex("http(s)?://([\w-]+\.)+[\w-]+(/[\w- ./?%&=]*)?")
        Return regEx.IsMatch(url)
    End Function

    ''' <summary>
    ''' WebClient raises this on the thread that started the request, the UI thread here, which is
    ''' what lets this handler show message boxes and change TileListBox.
    ''' </summary>
    Private Sub wc_OpenReadCompleted(sender As Object, e As OpenReadCompletedEventArgs)
        ' The count restarts for every response so the tile-view choice below only reflects this
        ' download.
        NumberOfFiles = 0
        If Not e.Error Is Nothing Then
            MessageBox.Show(e.Error.Message & vbCrLf, "Please make sure your have entered the correct IP address and Port Number.", MessageBoxButton.OK)
            Exit Sub
        End If
        ' The lists are cleared as each list arrives, so that reloading through refresh or home,
        ' even before the last list came, does not add the same files twice.
        ListOfAllDocs.Clear()
        'First clear all the doc lists just in case they are loaded already
        ClearAllFilesList()
        Using response = e.[Result]
            Using sr = New StreamReader(response)
                ' Each line of the response is one file URL, read until the end of the stream.
                While sr.Peek() >= 0
                    Dim Line As String = sr.ReadLine()
                    NumberOfFiles += 1
                    Process(Line)
                End While
            End Using
        End Using

        'The above code downloaded the list of files from the PC and put them into different lists
        'This if statement now decides which elements of code to run depending on the length of the list.
        'When the list is short, say 50 files, a tile is created for each file and displayed individually
        'When the list is very long, to fit the files into the tiles, a tile for each file type is created and the 
        'corresponding number of files of that type is displayed in the tile.

        UpdateThisTile()


        ' NumberOfFiles counts every line read, so with the default limit of 50, a list of 49
        ' files gets one tile per file and a list of 50 gets the per-type tiles.
        If NumberOfFiles < FldVwLimit Then
            Populate_TileView(ListOfAllDocs)
        Else
            Populate_FolderTiles()
        End If


    End Sub

    Private Sub Populate_FolderTiles()
        'Clear all the items in the tile listbox
        TileListBox.Items.Clear()

        'Create information for the tile elements
        Dim TitleContent As New List(Of String)
        ' TitleContent, TitleColor and NumberOfItem are matched by index. Each title must also
        ' equal a Case label in FolderHub_Click and the name of an icon under /FileTypeIcons.
        With TitleContent
            .Add("Word")
            .Add("Excel")
            .Add("PPT")
            .Add("PDF")
            .Add("Images")
            .Add("Media")
            .Add("Others")
        End With

        Dim TitleColor As New List(Of SolidColorBrush)
        With TitleColor
            .Add(New SolidColorBrush(Color.FromArgb(255, 25, 28, 141)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 49, 131, 33)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 248, 77, 33)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 227, 30, 39)))
            .Add(New SolidColorBrush(Colors.Magenta))
            .Add(New SolidColorBrush(Colors.Purple))
            ' The "Others" tile uses the phone's accent colour.
            .Add(CType(Application.Current.Resources("PhoneAccentBrush"), SolidColorBrush))
        End With

        Dim NumberOfItem As New List(Of Integer)
        With NumberOfItem
            .Add(WordDocList.Count)
            .Add(ExcelDocList.Count)
            .Add(PPTDocList.Count)
            .Add(PDFDocList.Count)
            .Add(ImagesDocList.Count)
            .Add(MediaDocList.Count)
            .Add(OtherDocList.Count)
        End With

        'Foach item, create a hub tile with the information above
        For i = 0 To TitleContent.Count - 1

            Dim TileToDisplay As New HubTile()
            TileToDisplay.Title = TitleContent(i)
            TileToDisplay.Message = "Tap this tile to see all your " & NumberOfItem(i) & " " & TitleContent(i) & " documents."
            TileToDisplay.Source = New BitmapImage(New Uri("/FileTypeIcons/" & TitleContent(i) + ".png", UriKind.Relative))
            TileToDisplay.Background = TitleColor(i)

            'Add click event to the tile so when clicked only docucments of the same type shows
            AddHandler TileToDisplay.Tap, AddressOf FolderHub_Click
            'Add the tile to the tile
            TileListBox.Items.Add(TileToDisplay)

        Next

    End Sub

    Private Sub FolderHub_Click(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)
        'when the tile is clicked, create a tile object so later I can grab the title of the tile to display the correct elements
        ' The sender is the HubTile the handler was attached to in Populate_FolderTiles, and its
        ' title picks which type list to show.
        Dim TappedTile As HubTile = CType(sender, HubTile)
        Dim TappedTileTitle As String = TappedTile.Title
        Select Case TappedTileTitle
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

        End Select
    End Sub

    Private Sub Process(Line As String)
        'one by one process alll files in the line
        Dim PCFileName As String = System.Net.HttpUtility.UrlDecode(Line.Substring((Line.LastIndexOf("/") + 1)))
        Dim AFileTile As New DocTile
        ' Using > 0 rather than >= 0 means a name that only starts with a dot, such as ".profile",
        ' keeps its whole name as Title and gets type "unknowntype".
        If PCFileName.LastIndexOf(".") > 0 Then
            AFileTile.Title = PCFileName.Substring(0, PCFileName.LastIndexOf("."))
            AFileTile.Type = PCFileName.Substring(PCFileName.LastIndexOf(".") + 1)
        Else
            AFileTile.Title = PCFileName
            AFileTile.Type = "unknowntype"
        End If

        ' The undecoded line is kept as the link, and a line that is not an absolute URI throws
        ' UriFormatException here.
        AFileTile.url = New Uri(Line, UriKind.Absolute)

        'Based on the file type, add to different lists
        Select Case AFileTile.Type.ToLowerInvariant
            Case "docx", "doc", "txt"
                WordDocList.Add(AFileTile)
            Case "ppt", "pptx"
                PPTDocList.Add(AFileTile)
            Case "xls", "xlsx"
                ExcelDocList.Add(AFileTile)
            Case "pdf"
                PDFDocList.Add(AFileTile)
            Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                ImagesDocList.Add(AFileTile)
            Case "mp3", "mp4", "wmv", "wma", "wav"
                MediaDocList.Add(AFileTile)
            Case Else
                OtherDocList.Add(AFileTile)

        End Select

        'Add the file to the list of all files
        ListOfAllDocs.Add(AFileTile)


    End Sub

    Private Sub Populate_TileView(ByVal ListOfDocsToDisplay As List(Of DocTile))

        'Refresh the tile view
        TileListBox.Items.Clear()
        AddHubTile()
        For i = 0 To ListOfDocsToDisplay.Count - 1
            Dim DocToDisplay As DocTile = ListOfDocsToDisplay.Item(i)

            Dim innerGrid As New Grid()
            Dim TextMain As New TextBlock()
            Dim TextType As New TextBlock()

            TextMain.Foreground = New SolidColorBrush(Colors.White)
            TextType.Foreground = New SolidColorBrush(Colors.White)

            TextMain.TextWrapping = System.Windows.TextWrapping.Wrap
            TextMain.VerticalAlignment = VerticalAlignment.Stretch
            TextMain.Margin = New Thickness(8, 2, 0, 0)

            TextType.VerticalAlignment = VerticalAlignment.Bottom
            TextType.Margin = New Thickness(8, 0, 0, 0)


            TextMain.Text = DocToDisplay.Title
            TextMain.FontSize = 24
            TextMain.MaxHeight = 135

            Select Case DocToDisplay.Type.ToLowerInvariant
                Case "docx", "doc", "txt"
                    TextType.Text = "WORD"
                    innerGrid.Background = New SolidColorBrush(Color.FromArgb(255, 25, 28, 141))
                Case "ppt", "pptx"
                    TextType.Text = "POWERPOINT"
                    innerGrid.Background = New SolidColorBrush(Color.FromArgb(255, 248, 77, 33))
                Case "xls", "xlsx"
                    TextType.Text = "EXCEL"
                    innerGrid.Background = New SolidColorBrush(Color.FromArgb(255, 49, 131, 33))
                Case "pdf"
                    TextType.Text = "PDF"
                    innerGrid.Background = New SolidColorBrush(Color.FromArgb(255, 227, 30, 39))
                Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                    TextType.Text = "IMAGE"
                    innerGrid.Background = New SolidColorBrush(Colors.Magenta)
                Case "mp3", "mp4", "wmv", "wma", "wav"
                    TextType.Text = "MEDIA"
                    innerGrid.Background = New SolidColorBrush(Colors.Purple)

                ' Unrecognised types get no background colour and show their extension in upper
                ' case.
                Case Else
                    TextType.Text = DocToDisplay.Type.ToUpperInvariant

            End Select

            innerGrid.Children.Add(TextMain)
            innerGrid.Children.Add(TextType)

            AddHandler innerGrid.Tap, AddressOf Tile_Tapped
            TileListBox.Items.Add(innerGrid)

            ' ListDisplayed remembers which list is on screen so Tile_Tapped can map the selected
            ' position back to a document.
            ListDisplayed = ListOfDocsToDisplay


        Next


    End Sub

    ''' <summary>
    ''' This adds a tile that reloads the file list when tapped.
    ''' </summary>
    Private Sub AddHubTile()
        Dim RefreshTile As New HubTile
        RefreshTile.Title = "文件"
        RefreshTile.Message = "此板块点击刷新按钮，下面去主UI中."
        RefreshTile.Source = New BitmapImage(New Uri("/PCFileDownload;component/Images/tileback.png", UriKind.Relative))
        AddHandler RefreshTile.Tap, AddressOf refresh_Click
        TileListBox.Items.Add(RefreshTile)
    End Sub

    Private Sub refresh_Click(sender As Object, e As EventArgs)
        'The following code reload all the items on the page.
        TileListBox.Items.Clear()
        LoadFileList()
    End Sub
    ''' <summary>
    ''' Shows the number of files just read on this page's start tile.
    ''' </summary>
    Private Sub UpdateThisTile()
        Dim ThisTile As Microsoft.Phone.Shell.ShellTile = Microsoft.Phone.Shell.ShellTile.ActiveTiles.FirstOrDefault(Function(tile) tile.NavigationUri.ToString().Contains("/LiveTileHandler_2.xaml"))
        If ThisTile IsNot Nothing Then
            ThisTile.Update(New Microsoft.Phone.Shell.StandardTileData With {.Count = NumberOfFiles})
        End If
    End Sub

    Private Sub Tile_Tapped(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)

        Dim i As Integer = TileListBox.SelectedIndex
        Dim NeedToOpen As DocTile = ListDisplayed.Item(i - 1)

        Dim FileUrl = NeedToOpen.url

        'Create a webbrowser task and tell it to open the URL
        Dim openFileTask As New WebBrowserTask
        openFileTask.Uri = FileUrl
        openFileTask.Show()

    End Sub

    Private Sub HomeBtn_click(sender As Object, e As EventArgs)

        LoadFileList()


    End Sub

End Class
