' Keeps a list of saved host servers and shows the files each one serves. Hosts come from text
' files in isolated storage and become text blocks in `locations`, placed between a heading at
' index 0 and an "add new" item at the end, so host i always sits at index i + 1. Refresh
' downloads a plain-text list of file URLs with WebClient. Process sorts each line into a DocTile
' type list, and the page then shows either every file as tiles and rows or one hub tile per type.
' Hosts marked with a "<name>_IsHugeServer" setting skip the download and open LargeServer.xaml
' instead. Pinning uses up to two host tiles plus one large-server tile, and the pinned host names
' are kept in settings so that deleting a host can also remove its tile.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Navigation
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports System.IO.IsolatedStorage
Imports System.Net
Imports System.Windows.Threading


Partial Public Class MainPage
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' Kept in the same order as the host blocks in `locations`, offset by one for the heading, so
    ''' ListOfHost(SelectedIndex - 1) is the host behind the selected block.
    ''' </summary>
    Dim ListOfHost As New List(Of Host)
    ''' <summary>
    ''' Every file parsed from the last download, in the order its lines arrived.
    ''' </summary>
    Dim ListOfAllDocs As New List(Of DocTile)
    ''' <summary>
    ''' Each of these seven lists receives one type group from Process. The extension groups in
    ''' Process, Populate_TileView and GetFileTypeIcon are written out separately, so a change to
    ''' one must be made in all three.
    ''' </summary>
    Dim WordDocList As New List(Of DocTile)
    Dim ExcelDocList As New List(Of DocTile)
    Dim PPTDocList As New List(Of DocTile)
    Dim PDFDocList As New List(Of DocTile)
    Dim ImagesDocList As New List(Of DocTile)
    Dim MediaDocList As New List(Of DocTile)
    Dim OtherDocList As New List(Of DocTile)
    ''' <summary>
    ''' Holds references to the seven type lists so that ClearAllFilesList can empty them all in one
    ''' loop; clearing through it clears the very lists the fields point at.
    ''' </summary>
    Dim ListOfDocLists As New List(Of List(Of DocTile))
    ''' <summary>
    ''' The list most recently passed to Populate_TileView. Both tap handlers index into it, so its
    ''' order must match the tiles and rows on screen. It is the same list object, not a copy.
    ''' </summary>
    Dim ListDisplayed As New List(Of DocTile)
    ''' <summary>
    ''' Number of lines in the last download. It decides between the full view and folder tiles, and
    ''' again whether icon taps sort the list.
    ''' </summary>
    Dim NumberOfFiles As Int32
    ''' <summary>
    ''' Threshold for the folder view. With the default of 50, a list of 49 files is shown in full,
    ''' while 50 or more files are shown as seven folder tiles.
    ''' </summary>
    Dim FldVwLimit As Int32
    ''' <summary>
    ''' Filled from the "PinedHost" and "PinedHost2" settings in DeleteTheTileIfAny, just before
    ''' they are compared with a host being deleted.
    ''' </summary>
    Dim PinedHost As String
    Dim PinedHost2 As String
    ''' <summary>
    ''' A two-second watchdog. refresh_Click starts it, and a completed download or TimeOver stops
    ''' it.
    ''' </summary>
    Dim Timer As New DispatcherTimer
    ''' <summary>
    ''' Registers the seven type lists before the page is built. ClearAllFilesList is their only
    ''' consumer, so the order of these adds carries no meaning.
    ''' </summary>
    Public Sub New()
        ListOfDocLists.Add(WordDocList)
        ListOfDocLists.Add(ExcelDocList)
        ListOfDocLists.Add(PPTDocList)
        ListOfDocLists.Add(PDFDocList)
        ListOfDocLists.Add(ImagesDocList)
        ListOfDocLists.Add(MediaDocList)
        ListOfDocLists.Add(OtherDocList)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Rebuilds the whole host list each time Loaded is raised, so hosts added or edited on other
    ''' pages show up, and then picks the application-bar buttons for the current MainPage index.
    ''' </summary>
    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        InitialiseUI()

        ' Uses the same rule as MainPage_SelectionChanged: index 0 gets the edit buttons, and any
        ' other index gets refresh or open.
        If MainPage.SelectedIndex = 0 Then
            AddEditButtons()
        Else
            AddRefreshBtn()
        End If

    End Sub
    ''' <summary>
    ''' The order of steps fixes the index layout of `locations`. PrepareUI puts the heading at 0,
    ''' LoadUserSettings appends the hosts, and the "add new" item comes last. SetHostPC can only
    ''' find a host after its block exists.
    ''' </summary>
    Private Sub InitialiseUI()
        locations.Items.Clear()
        TileListBox.Items.Clear()
        listViewList.Items.Clear()
        ' Emptied first so that reloading from storage does not append every host a second time.
        ListOfHost.Clear()

        PrepareUI()
        LoadUserSettings()
        AddTheAddNewMenuItem()
        SetHostPC()

    End Sub
    ''' <summary>
    ''' Always added last. Selection handlers and loops treat Count - 1 as this item and skip it.
    ''' </summary>
    Private Sub AddTheAddNewMenuItem()
        Dim AddNewEle As New TextBlock
        AddNewEle.Margin = New Thickness(10)
        AddNewEle.Text = "添加新的..."
        AddNewEle.FontSize = 32
        AddNewEle.Foreground = New SolidColorBrush(Colors.DarkGray)
        AddHandler AddNewEle.Tap, AddressOf AddNew_Tap
        locations.Items.Add(AddNewEle)
    End Sub
    ''' <summary>
    ''' Puts the heading at index 0 of `locations` and the refresh hub tile at index 0 of
    ''' TileListBox; Tile_Tapped relies on that tile by subtracting 1.
    ''' </summary>
    Private Sub PrepareUI()
        Dim element As New TextBlock
        element.Text = "地址"
        element.Margin = New Thickness(5, -20, 10, 20)
        element.FontSize = 68
        element.Foreground = New SolidColorBrush(Colors.Black)
        locations.Items.Add(element)
        AddHubTile()
    End Sub
    ''' <summary>
    ''' Reads the view limit, then builds one Host per text file under UserPC. The UI is filled only
    ''' if at least one host loaded.
    ''' </summary>
    Private Sub LoadUserSettings()
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings

        If settings.Contains("FldVwLimit") Then
            ' The limit is kept in settings as a string and converted with CInt.
            FldVwLimit = CInt(TryCast(IsolatedStorageSettings.ApplicationSettings("FldVwLimit"), String))
        Else
            FldVwLimit = 50
        End If


        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication

            If isoStore.DirectoryExists("UserPC") Then

                ' Each .txt file under UserPC is one host. The file name without the extension is
                ' the host name, and the first line of the file is its URL.
                Dim FileNames() As String = isoStore.GetFileNames("UserPC/*.txt")
                Dim FilesCount As Int32 = FileNames.Count
                For X As Int32 = 0 To FilesCount - 1
                    Dim FileName As String = CStr(FileNames.GetValue(X))
                    Dim host As New Host

                    ' Cuts at the first ".txt", so "Office.txt" gives the host name "Office".
                    host.HostName = FileName.Remove(FileName.IndexOf(".txt"))

                    Try

                        Using reader As New StreamReader(isoStore.OpenFile("UserPC/" & FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read))
                            ' Only the first line is read; any further lines in the file are
                            ' ignored.
                            host.HostIP = reader.ReadLine
                        End Using

                        ' Reached only when the file was read without an IsolatedStorageException.
                        ' A file that fails is reported and skipped, and the remaining hosts still
                        ' load.
                        ListOfHost.Add(host)

                    Catch ex As System.IO.IsolatedStorage.IsolatedStorageException
                        MessageBox.Show(ex.Message, "An IsolatedStorage related error occured", MessageBoxButton.OK)

                    End Try

                Next

            End If
        End Using

        ' With no hosts, only the heading and "add new" remain in `locations`, and a hint is shown
        ' instead.
        If ListOfHost.Count > 0 Then
            UpdateUI()
        Else
            MessageBox.Show("您可以添加和保存添加新的主机服务器上的信息...下面.", "您的服务器现在是空", MessageBoxButton.OK)
        End If

    End Sub
    ''' <summary>
    ''' Restores the host that was selected last, using the name saved under "LastHost" by
    ''' SaveThisHostAsLast.
    ''' </summary>
    Private Sub SetHostPC()
        Dim LastHostName As String = ""

        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If settings.Contains("LastHost") Then
            LastHostName = TryCast(IsolatedStorageSettings.ApplicationSettings("LastHost"), String)
            SelectThis(LastHostName)
        End If
    End Sub
    ''' <summary>
    ''' Scans only the host blocks, from index 1 to Count - 2; with three hosts the items are 0 to 4
    ''' and the loop visits 1 to 3. If two blocks share the text, the later one wins. Setting
    ''' SelectedIndex raises locations_SelectionChanged, which highlights the block and saves it
    ''' again.
    ''' </summary>
    Private Sub SelectThis(LastHostName As String)
        Dim hostPC As TextBlock
        For X As Int32 = 1 To (locations.Items.Count - 2)
            hostPC = CType(locations.Items.Item(X), TextBlock)
            If hostPC.Text = LastHostName Then
                locations.SelectedIndex = X
            End If
        Next
    End Sub
    ''' <summary>
    ''' Appends one block per host in ListOfHost order. It must run after PrepareUI and before
    ''' AddTheAddNewMenuItem to keep the index layout.
    ''' </summary>
    Private Sub UpdateUI()
        Dim CountNum As Int32 = ListOfHost.Count
        If CountNum > 0 Then
            For i As Int32 = 0 To CountNum - 1
                Dim element As New TextBlock
                element.Margin = New Thickness(5, 20, 5, 20)
                element.Text = ListOfHost(i).HostName
                element.FontSize = 40
                element.Foreground = New SolidColorBrush(Colors.Black)
                AddHandler element.Tap, AddressOf Locations_Tap
                AddHandler element.Hold, AddressOf Locations_Hold
                locations.Items.Add(element)
                ' Each block gets its own context menu. Its handlers act on
                ' locations.SelectedIndex, which Locations_Hold sets.
                AddContextMenu(element)
            Next
        End If
    End Sub
    Private Sub AddNew_Tap(sender As Object, e As Input.GestureEventArgs)
        Me.NavigationService.Navigate(New Uri("/AddNew.xaml", UriKind.Relative))
    End Sub
    ''' <summary>
    ''' Highlights the tapped block, then swaps it between the host name and the server part of the
    ''' URL.
    ''' </summary>
    Private Sub Locations_Tap(sender As Object, e As Input.GestureEventArgs)
        Dim ThisTextBlock As TextBlock = CType(sender, TextBlock)
        HighLightThis(ThisTextBlock)
        ShowTheIP(ThisTextBlock)
    End Sub
    ''' <summary>
    ''' Only colours this block; ChangeOtherLocationColor resets the rest.
    ''' </summary>
    Private Sub HighLightThis(ByVal ThisBlock As TextBlock)
        ThisBlock.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 148, 255))
    End Sub
    ''' <summary>
    ''' Finds the host through locations.SelectedIndex rather than the tapped block, so it relies on
    ''' the tap having already selected that block.
    ''' </summary>
    Private Sub ShowTheIP(ByVal ThisBlock As TextBlock)
        Dim SelectedIndex As Int32 = locations.SelectedIndex
        Dim ThisHost As Host = ListOfHost(SelectedIndex - 1)
        Dim SelectedHost As String = ThisHost.HostName
        ' Keeps the part of HostIP before "/~files", so the stored URL must contain that marker.
        Dim SelectedIP As String = ThisHost.HostIP.Substring(0, ThisHost.HostIP.IndexOf("/~files"))
        ' A block showing the name switches to the URL at the smaller size, and a block showing
        ' the URL switches back. Text matching neither is left as it is.
        Select Case ThisBlock.Text
            Case SelectedHost
                ThisBlock.Text = SelectedIP
                ThisBlock.FontSize = 32
            Case SelectedIP
                ThisBlock.Text = SelectedHost
                ThisBlock.FontSize = 40
        End Select
        ' Resets every other block to black and to its host name, so at most one block shows its
        ' URL at a time.
        ChangeOtherLocationColor(SelectedIndex)
        ShowOtherLocationHostName(SelectedIndex)
    End Sub
    ''' <summary>
    ''' Loops over host indices only, so the heading and the "add new" item keep their own colours.
    ''' </summary>
    Private Sub ChangeOtherLocationColor(ByVal ThisBlockIndex As Int32)
        Dim X As Int32
        Dim OtherLocationBlock As TextBlock
        For X = 1 To locations.Items.Count - 2
            If X <> ThisBlockIndex Then
                OtherLocationBlock = CType(locations.Items.Item(X), TextBlock)
                OtherLocationBlock.Foreground = New SolidColorBrush(Colors.Black)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Block X maps to ListOfHost(X - 1), which restores the name of any block that was showing a
    ''' URL.
    ''' </summary>
    Private Sub ShowOtherLocationHostName(ByVal ThisBlockIndex As Int32)
        Dim X As Int32
        Dim OtherLocationBlock As TextBlock
        For X = 1 To locations.Items.Count - 2
            If X <> ThisBlockIndex Then
                OtherLocationBlock = CType(locations.Items.Item(X), TextBlock)
                OtherLocationBlock.Text = ListOfHost(X - 1).HostName
                OtherLocationBlock.FontSize = 40
            End If
        Next
    End Sub
    ''' <summary>
    ''' Acts only when the bar holds more than one button, which is the three-button set from
    ''' AddEditButtons. After it runs the bar holds at most one button, so repeated calls leave it
    ''' alone. If no host is selected, the bar stays empty.
    ''' </summary>
    Private Sub AddRefreshBtn()
        If ApplicationBar.Buttons.Count > 1 Then
            ApplicationBar.Buttons.Clear()

            Dim index As Int32 = locations.SelectedIndex - 1
            If index >= 0 Then
                Dim SelectedHost As Host = ListOfHost.Item(index)
                Dim SelectedHostName As String = SelectedHost.HostName
                ' A large server gets an "open" button that goes to LargeServer.xaml; any other
                ' host gets refresh.
                If IsLargeServer(SelectedHostName) Then
                    Dim LargeServer As New ApplicationBarIconButton
                    LargeServer.Text = "open"
                    LargeServer.IconUri = New Uri("/images/server.png", UriKind.Relative)
                    AddHandler LargeServer.Click, AddressOf OpenServer_clicked
                    ApplicationBar.Buttons.Add(LargeServer)
                Else
                    Dim refreshBtn As New ApplicationBarIconButton(New Uri("/Images/refresh.png", UriKind.Relative))
                    AddHandler refreshBtn.Click, AddressOf refresh_Click
                    refreshBtn.Text = "刷新"
                    ApplicationBar.Buttons.Add(refreshBtn)
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Also the Tap handler of the refresh hub tile from AddHubTile, which is why it takes a plain
    ''' EventArgs. Large servers are opened rather than downloaded.
    ''' </summary>
    Private Sub refresh_Click(ByVal sender As Object, ByVal e As EventArgs)
        If locations.SelectedIndex > 0 Then
            Dim index As Int32 = locations.SelectedIndex - 1
            Dim SelectedHost As Host = ListOfHost.Item(index)
            Dim SelectedHostName As String = SelectedHost.HostName
            If IsLargeServer(SelectedHostName) Then
                LoadLargeServerView(SelectedHostName)
            Else

                ' Clears both views and adds the refresh tile back, so it stays at index 0 of
                ' TileListBox.
                TileListBox.Items.Clear()
                listViewList.Items.Clear()
                AddHubTile()
                ListOfAllDocs.Clear()
                ClearAllFilesList()
                ' A new WebClient is made for each refresh. The list arrives in
                ' wc_OpenReadCompleted on its own schedule.
                Dim wc As New WebClient
                AddHandler wc.OpenReadCompleted, AddressOf wc_OpenReadCompleted
                wc.OpenReadAsync(New System.Uri(SelectedHost.HostIP))
                ' The watchdog fires after two seconds. RemoveHandler before AddHandler keeps
                ' exactly one TimeOver subscription across repeated refreshes.
                Timer.Interval = New TimeSpan(0, 0, 2)
                Timer.Start()
                RemoveHandler Timer.Tick, AddressOf TimeOver
                AddHandler Timer.Tick, AddressOf TimeOver
                ' The indeterminate bar runs until wc_OpenReadCompleted turns it off.
                Me.Progressbar1.IsIndeterminate = True
            End If
        Else
            ' Reached when the heading is selected or nothing is selected.
            MessageBox.Show("请点击从左边第一个列表中选择一个主机服务器.", "没有选择的服务器", MessageBoxButton.OK)
        End If
    End Sub
    Private Sub MainPage_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles MainPage.SelectionChanged
        If MainPage.SelectedIndex = 0 Then
            AddEditButtons()
        Else
            AddRefreshBtn()
        End If
    End Sub
    ''' <summary>
    ''' Selecting the held block makes the context-menu handlers, which read
    ''' locations.SelectedIndex, act on this host.
    ''' </summary>
    Private Sub Locations_Hold(sender As Object, e As Input.GestureEventArgs)
        Dim ThisTextBlock As TextBlock = CType(sender, TextBlock)
        Me.locations.SelectedItem = ThisTextBlock
    End Sub
    Private Sub locations_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles locations.SelectionChanged
        ' Skips the heading at 0 and the "add new" item at Count - 1. For any other item, the
        ' block's current text is saved as the last host, and SelectThis later matches on that
        ' text.
        If locations.SelectedIndex <> (locations.Items.Count - 1) And locations.SelectedIndex <> 0 Then
            Dim ThisTextBlock As TextBlock = CType(locations.SelectedItem, TextBlock)
            Dim HostName As String = ThisTextBlock.Text
            Dim SelectedIndex As Int32 = locations.SelectedIndex
            HighLightThis(ThisTextBlock)
            ChangeOtherLocationColor(SelectedIndex)
            SaveThisHostAsLast(HostName)
        End If
    End Sub
    ''' <summary>
    ''' Adds the key on first use and overwrites it afterwards. Save then writes the settings out so
    ''' they survive a restart. The other setting writers on this page follow the same pattern.
    ''' </summary>
    Private Sub SaveThisHostAsLast(ByVal HostName As String)
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not settings.Contains("LastHost") Then
            settings.Add("LastHost", HostName)
            settings.Save()
        Else
            settings("LastHost") = HostName
            settings.Save()
        End If
    End Sub
    ''' <summary>
    ''' Builds an edit, delete and pin menu for one host block. Its items call the same routines as
    ''' the application-bar buttons.
    ''' </summary>
    Private Sub AddContextMenu(ByVal HostNameBlock As TextBlock)
        Dim menu As New ContextMenu
        menu.Background = New SolidColorBrush(Colors.White)
        menu.Foreground = New SolidColorBrush(Colors.Black)
        menu.BorderBrush = New SolidColorBrush(Colors.Black)
        menu.BorderThickness = New Thickness(3)
        menu.IsZoomEnabled = False

        Dim EditMenuItem As New MenuItem
        EditMenuItem.Header = "edit"
        EditMenuItem.Foreground = New SolidColorBrush(Colors.Black)
        EditMenuItem.Background = New SolidColorBrush(Colors.White)
        EditMenuItem.FontSize = 40
        EditMenuItem.Padding = New Thickness(20, 10, 5, 20)
        AddHandler EditMenuItem.Click, AddressOf CM_Edit_Clicked
        menu.Items.Add(EditMenuItem)


        Dim DeleteMenuItem As New MenuItem
        DeleteMenuItem.Header = "delete"
        DeleteMenuItem.Foreground = New SolidColorBrush(Colors.Black)
        DeleteMenuItem.Background = New SolidColorBrush(Colors.White)
        DeleteMenuItem.FontSize = 40
        DeleteMenuItem.Padding = New Thickness(20, 10, 5, 20)
        AddHandler DeleteMenuItem.Click, AddressOf CM_Delete_Clicked
        menu.Items.Add(DeleteMenuItem)

        Dim PinMenuItem As New MenuItem
        PinMenuItem.Header = "固定到开始屏幕"
        PinMenuItem.Foreground = New SolidColorBrush(Colors.Black)
        PinMenuItem.Background = New SolidColorBrush(Colors.White)
        PinMenuItem.FontSize = 40
        PinMenuItem.Padding = New Thickness(20, 10, 5, 20)
        AddHandler PinMenuItem.Click, AddressOf CM_Pin_Clicked
        menu.Items.Add(PinMenuItem)

        ContextMenuService.SetContextMenu(HostNameBlock, menu)

    End Sub
    ''' <summary>
    ''' Uses the current selection, which Locations_Hold has just set to the held block.
    ''' </summary>
    Private Sub CM_Edit_Clicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim SelectedIndex As Int32 = locations.SelectedIndex
        Dim ThisHost As Host = ListOfHost(SelectedIndex - 1)
        Dim SelectedHost As String = ThisHost.HostName
        Dim SelectedIP As String = ThisHost.HostIP
        Edit(SelectedHost, SelectedIP)
    End Sub
    ''' <summary>
    ''' The host name is read before DeleteAHost, because that call rebuilds ListOfHost and the
    ''' selection. The file is deleted first, then any tile, then the setting keyed by the name.
    ''' </summary>
    Private Sub CM_Delete_Clicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim SelectedIndex As Int32 = locations.SelectedIndex
        Dim ThisHost As Host = ListOfHost(SelectedIndex - 1)
        Dim SelectedHostName As String = ThisHost.HostName
        DeleteAHost(SelectedHostName)
        DeleteTheTileIfAny(SelectedHostName)
        ClearIsolatedStore(SelectedHostName)

    End Sub
    Private Sub CM_Pin_Clicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        StartThePinProcess()
    End Sub
    ''' <summary>
    ''' Large servers get their single tile of their own. Any other host takes the first free of two
    ''' tile slots, and when both are taken RemoveATile asks the user what to do.
    ''' </summary>
    Private Sub StartThePinProcess()
        Dim LastSelection As Int32 = locations.SelectedIndex
        If LastSelection < 1 Then
            MessageBox.Show("请选择你想固定到实时瓷砖的主机名.", "没有选中主机", MessageBoxButton.OK)
        Else
            Dim SelectedHost As Host = ListOfHost(LastSelection - 1)
            Dim SelectedHostName As String = SelectedHost.HostName
            If Not IsLargeServer(SelectedHostName) Then
                ' A slot is taken when an active tile's NavigationUri contains its handler page.
                ' The two checks cannot match each other's tile, since "/LiveTileHandler_2.xaml"
                ' does not contain "/LiveTileHandler.xaml".
                Dim HostTile1 As ShellTile = ShellTile.ActiveTiles.FirstOrDefault(Function(tile) tile.NavigationUri.ToString().Contains("/LiveTileHandler.xaml"))
                If HostTile1 Is Nothing Then
                    SavePinedHost1(SelectedHostName)
                    PinThisTile("/LiveTileHandler.xaml", SelectedHostName)
                Else
                    Dim HostTile2 As ShellTile = ShellTile.ActiveTiles.FirstOrDefault(Function(tile) tile.NavigationUri.ToString().Contains("/LiveTileHandler_2.xaml"))
                    If HostTile2 Is Nothing Then
                        SavePinedHost2(SelectedHostName)
                        PinThisTile("/LiveTileHandler_2.xaml", SelectedHostName)
                    Else
                        RemoveATile()
                    End If
                End If
            Else
                PinTheLargeServer(SelectedHostName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A large server has one tile of its own, which opens LargeServerTileHandler for the host
    ''' saved as "HugeServer_tile". Pinning another large server replaces it.
    ''' </summary>
    Private Sub PinTheLargeServer(ByVal HostName As String)
        DeleteThisTile("/LargeServerTileHandler.xaml")
        SaveTileHost(HostName)
        PinThisTile("/LargeServerTileHandler.xaml", HostName)
    End Sub
    ''' <summary>
    ''' Only the setting is written here; the PinedHost field is read back from it in
    ''' DeleteTheTileIfAny.
    ''' </summary>
    Private Sub SavePinedHost1(ByVal thisHostName As String)
        Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not env.Contains("PinedHost") Then
            env.Add("PinedHost", thisHostName)
            env.Save()
        Else
            env("PinedHost") = thisHostName
            env.Save()
        End If
    End Sub

    ''' <summary>
    ''' Stores the name in both the field and the "PinedHost2" setting.
    ''' </summary>
    Private Sub SavePinedHost2(ByVal thisHostName As String)
        PinedHost2 = thisHostName
        Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not env.Contains("PinedHost2") Then
            env.Add("PinedHost2", thisHostName)
            env.Save()
        Else
            env("PinedHost2") = thisHostName
            env.Save()
        End If
    End Sub

    ''' <summary>
    ''' The tile's Uri is only the handler page and carries no host name, so each caller saves the
    ''' name in settings before pinning. The host name becomes the tile title.
    ''' </summary>
    Private Sub PinThisTile(ByVal TileUri As String, ByVal HostName As String)
        Dim tileData = New StandardTileData() With {
                        .BackgroundImage = New Uri("PCIcon.png", UriKind.Relative),
                        .Title = HostName,
                        .Count = 0,
                        .BackTitle = "PC File Download",
                        .BackContent = "",
                        .BackBackgroundImage = New Uri("/Background.png", UriKind.Relative)
                    }
        ShellTile.Create(New Uri(TileUri, UriKind.Relative), tileData)
    End Sub

    ''' <summary>
    ''' With OK, the last active tile is deleted and pinning starts over. If that tile was not one
    ''' of the two host slots, both slots are still taken and the prompt appears again.
    ''' </summary>
    Private Sub RemoveATile()
        Dim result = MessageBox.Show("Click 'OK' to remove the last created tile now and then pin it again, or click 'Cancel' to remove a tile manually", "Maximum number of tiles reached", MessageBoxButton.OKCancel)

        If result = MessageBoxResult.OK Then
            RemoveTheLastTile()
            StartThePinProcess()
        End If
    End Sub
    Private Sub RemoveTheLastTile()
        ' Takes whatever tile ShellTile.ActiveTiles lists last.
        Dim LastTile = ShellTile.ActiveTiles.Last()
        LastTile.Delete()
    End Sub

    ''' <summary>
    ''' Deletes the host's file and rebuilds the whole page from storage, so ListOfHost and the
    ''' blocks drop the host together.
    ''' </summary>
    Private Sub DeleteAHost(ByVal SelectedHostName As String)
        Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
            If isoStore.FileExists("UserPC/" & SelectedHostName & ".txt") Then
                isoStore.DeleteFile("UserPC/" & SelectedHostName & ".txt")
                InitialiseUI()
            Else
                MessageBox.Show("does not exist. There must be an error.", SelectedHostName, MessageBoxButton.OK)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Passes nothing in the Uri. The name and URL are saved under "HostToEdit" and "IPtoEdit"
    ''' before navigating to EditHost.xaml.
    ''' </summary>
    Private Sub Edit(ByVal SelectedHost As String, ByVal SelectedIP As String)
        Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not env.Contains("HostToEdit") Then
            env.Add("HostToEdit", SelectedHost)
            env.Save()
        Else
            env("HostToEdit") = SelectedHost
            env.Save()
        End If

        If Not env.Contains("IPtoEdit") Then
            env.Add("IPtoEdit", SelectedIP)
            env.Save()
        Else
            env("IPtoEdit") = SelectedIP
            env.Save()
        End If

        Me.NavigationService.Navigate(New Uri("/EditHost.xaml", UriKind.Relative))
    End Sub
    'Read Open completed
    Private Sub wc_OpenReadCompleted(ByVal sender As Object, ByVal e As OpenReadCompletedEventArgs)
        ' These run before the error check, so the count and the progress bar reset even when the
        ' download fails.
        NumberOfFiles = 0
        Progressbar1.IsIndeterminate = False
        ' On an error the method returns before Timer.Stop, so TimeOver still reports the delay if
        ' it has not fired yet.
        If Not e.Error Is Nothing Then Exit Sub
        If Not Timer Is Nothing Then
            ' Stopping here keeps the slow-download message from appearing after a successful
            ' download.
            Timer.Stop()
        End If
        ' Emptied again as each list arrives, so a second refresh made before the first list came
        ' doesn't list the files twice.
        listViewList.Items.Clear()
        ListOfAllDocs.Clear()
        ClearAllFilesList()

        ' Each line of the response is one file URL. It is counted and handed to Process, which
        ' files it into the type lists and ListOfAllDocs.
        Using stream As Stream = e.Result
            Using reader As New StreamReader(stream)
                While reader.Peek >= 0
                    Dim DocLink As String = reader.ReadLine
                    NumberOfFiles += 1
                    Process(DocLink)
                End While
            End Using
        End Using
        ' Only a suggestion; the files are still shown as usual below.
        If NumberOfFiles > 300 Then
            MessageBox.Show("You have loaded " & NumberOfFiles & " files into HFS, it is suggested that you set this PC as a 'huge file server' to utilise the alternate view mode.", "Too many files", MessageBoxButton.OK)
        End If
        ' With the default limit of 50, a 49-line list shows every file as a tile and a row, while
        ' 50 or more show seven folder tiles and leave the list view empty until a folder is
        ' tapped.
        If NumberOfFiles < FldVwLimit Then
            Populate_TileView(ListOfAllDocs)
            Populate_ListView(ListOfAllDocs)
        Else
            Populate_FolderTiles()
        End If

    End Sub
    ''' <summary>
    ''' Three parallel lists indexed by X describe the seven folders. Their order must agree, and
    ''' each title is also the icon file name under /FileTypeIcons and the key FolderHub_Click
    ''' matches. The tiles are appended after the refresh tile that refresh_Click left at index 0.
    ''' </summary>
    Private Sub Populate_FolderTiles()
        Dim TitleContent As New List(Of String)
        With TitleContent
            .Add("Word")
            .Add("Excel")
            .Add("PPT")
            .Add("PDF")
            .Add("Images")
            .Add("Media")
            .Add("Others")
        End With
        Dim LiveCount As New List(Of Int32)
        Dim BackgroundColor As New List(Of SolidColorBrush)
        With BackgroundColor
            .Add(New SolidColorBrush(Color.FromArgb(255, 25, 28, 141)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 49, 131, 33)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 248, 77, 33)))
            .Add(New SolidColorBrush(Color.FromArgb(255, 227, 30, 39)))
            .Add(New SolidColorBrush(Colors.Magenta))
            .Add(New SolidColorBrush(Colors.Purple))
            ' "Others" uses the phone's accent brush, the same fallback that GetFileTypeIcon uses.
            .Add(CType(Application.Current.Resources("PhoneAccentBrush"), SolidColorBrush))
        End With

        With LiveCount
            .Add(WordDocList.Count)
            .Add(ExcelDocList.Count)
            .Add(PPTDocList.Count)
            .Add(PDFDocList.Count)
            .Add(ImagesDocList.Count)
            .Add(MediaDocList.Count)
            .Add(OtherDocList.Count)
        End With

        For X As Int32 = 0 To TitleContent.Count - 1

            Dim HubTile As New HubTile()
            HubTile.Title = TitleContent.Item(X)
            ' With 12 Word files this reads "Tap this tile to see all your 12 Word documents."
            HubTile.Message = "Tap this tile to see all your " & LiveCount.Item(X) & " " & TitleContent.Item(X) & " documents."
            HubTile.Source = New BitmapImage(New Uri("/FileTypeIcons/" & TitleContent.Item(X) & ".png", UriKind.Relative))
            HubTile.Background = BackgroundColor.Item(X)
            AddHandler HubTile.Tap, AddressOf FolderHub_Click
            TileListBox.Items.Add(HubTile)

        Next

    End Sub
    Private Sub ClearAllFilesList()
        For X As Int32 = 0 To ListOfDocLists.Count - 1
            ListOfDocLists.Item(X).Clear()
        Next

    End Sub
    ''' <summary>
    ''' Shows one type list. Populate_TileView replaces the folder tiles with that list's files and
    ''' makes it ListDisplayed, and the rows are added to the list view.
    ''' </summary>
    Private Sub FolderHub_Click(ByVal sender As Object, ByVal e As Input.GestureEventArgs)
        Dim ThisHubTile As HubTile = CType(sender, HubTile)
        Dim FolderName As String = ThisHubTile.Title
        ' Titles come from Populate_FolderTiles. The Case Else branch is reached only if the two
        ' sets of names drift apart.
        Select Case FolderName
            Case "Word"
                Populate_TileView(WordDocList)
                Populate_ListView(WordDocList)
            Case "Excel"
                Populate_TileView(ExcelDocList)
                Populate_ListView(ExcelDocList)
            Case "PPT"
                Populate_TileView(PPTDocList)
                Populate_ListView(PPTDocList)
            Case "PDF"
                Populate_TileView(PDFDocList)
                Populate_ListView(PDFDocList)
            Case "Images"
                Populate_TileView(ImagesDocList)
                Populate_ListView(ImagesDocList)
            Case "Media"
                Populate_TileView(MediaDocList)
                Populate_ListView(MediaDocList)
            Case "Others"
                Populate_TileView(OtherDocList)
                Populate_ListView(OtherDocList)
            Case Else
                MessageBox.Show("This shouldn't have happened. Please report to the developer developer@mail.example", "Couldn't determine the file type", MessageBoxButton.OK)
        End Select
    End Sub
    ''' <summary>
    ''' Turns one URL line into a DocTile and files it under its type. For a line ending in
    ''' "Report%20Q1.final.docx", the decoded name is "Report Q1.final.docx", giving the title
    ''' "Report Q1.final" and the type "docx".
    ''' </summary>
    Private Sub Process(ByVal Line As String)
        Dim DocName As String = HttpUtility.UrlDecode(Line.Substring(Line.LastIndexOf("/") + 1))

        Dim ThisDoc As New DocTile
        ' A name with no dot, or whose only dot is its first character such as ".profile", keeps
        ' the whole name as its title and is given the type "unknowntype", so it lands in
        ' OtherDocList.
        If DocName.LastIndexOf(".") > 0 Then
            ThisDoc.Title = DocName.Substring(0, DocName.LastIndexOf("."))
            ThisDoc.Type = DocName.Substring(DocName.LastIndexOf(".") + 1)
        Else
            ThisDoc.Title = DocName
            ThisDoc.Type = "unknowntype"
        End If
        ' The line is parsed as an absolute Uri, so every line of the list must be a full URL.
        ThisDoc.url = New Uri(Line, UriKind.Absolute)

        ' Extensions are matched in lower case, so "PDF" and "pdf" fall in the same group.
        Select Case (ThisDoc.Type.ToLowerInvariant)
            Case "docx", "doc", "txt"
                WordDocList.Add(ThisDoc)
            Case "ppt", "pptx"
                PPTDocList.Add(ThisDoc)
            Case "xls", "xlsx"
                ExcelDocList.Add(ThisDoc)
            Case "pdf"
                PDFDocList.Add(ThisDoc)
            Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                ImagesDocList.Add(ThisDoc)
            Case "mp3", "mp4", "wmv", "wma", "wav"
                MediaDocList.Add(ThisDoc)
            Case Else
                OtherDocList.Add(ThisDoc)
        End Select

        ' Every document also goes into ListOfAllDocs, whatever its type.
        ListOfAllDocs.Add(ThisDoc)
    End Sub
    ''' <summary>
    ''' Clears the tiles, puts the refresh tile back at index 0, then adds one Grid per document.
    ''' Tile index is therefore document index + 1, the offset Tile_Tapped subtracts.
    ''' </summary>
    Private Sub Populate_TileView(ByVal ListOfDocsToDisplay As List(Of DocTile))

        TileListBox.Items.Clear()
        AddHubTile()

        For Y As Int32 = 0 To ListOfDocsToDisplay.Count - 1
            Dim ThisDoc As DocTile = ListOfDocsToDisplay.Item(Y)
            Dim ItemContainer As New Grid
            Dim NameEle As New TextBlock
            Dim TypeEle As New TextBlock
            NameEle.Foreground = New SolidColorBrush(Colors.White)
            TypeEle.Foreground = New SolidColorBrush(Colors.White)
            NameEle.TextWrapping = TextWrapping.Wrap
            NameEle.VerticalAlignment = Windows.VerticalAlignment.Stretch
            NameEle.Margin = New Thickness(8, 2, 0, 0)
            TypeEle.VerticalAlignment = Windows.VerticalAlignment.Bottom
            TypeEle.Margin = New Thickness(8, 0, 0, 0)
            NameEle.Text = ThisDoc.Title
            NameEle.FontSize = 24
            ' Long names wrap and are cut at 135 pixels, while the type label sits at the bottom
            ' of the tile.
            NameEle.MaxHeight = 135

            Select Case (ThisDoc.Type.ToLowerInvariant)
                Case "docx", "doc", "txt"
                    TypeEle.Text = "WORD"
                    ItemContainer.Background = New SolidColorBrush(Color.FromArgb(255, 25, 28, 141))
                Case "ppt", "pptx"
                    TypeEle.Text = "POWERPOINT"
                    ItemContainer.Background = New SolidColorBrush(Color.FromArgb(255, 248, 77, 33))
                Case "xls", "xlsx"
                    TypeEle.Text = "EXCEL"
                    ItemContainer.Background = New SolidColorBrush(Color.FromArgb(255, 49, 131, 33))
                Case "pdf"
                    TypeEle.Text = "PDF"
                    ItemContainer.Background = New SolidColorBrush(Color.FromArgb(255, 227, 30, 39))
                Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                    TypeEle.Text = "IMAGE"
                    ItemContainer.Background = New SolidColorBrush(Colors.Magenta)
                Case "mp3", "mp4", "wmv", "wma", "wav"
                    TypeEle.Text = "MEDIA"
                    ItemContainer.Background = New SolidColorBrush(Colors.Purple)
                Case Else
                    ' Unknown extensions show in upper case, so "zip" becomes "ZIP". This branch
                    ' sets no background.
                    TypeEle.Text = ThisDoc.Type.ToUpperInvariant
            End Select
            ItemContainer.Children.Add(NameEle)
            ItemContainer.Children.Add(TypeEle)
            AddHandler ItemContainer.Tap, AddressOf Tile_Tapped
            TileListBox.Items.Add(ItemContainer)
            ' Stores a reference to the caller's list. Later changes to that list, such as
            ' ClearAllFilesList on the next download, show up in ListDisplayed as well.
            ListDisplayed = ListOfDocsToDisplay
        Next

    End Sub
    Private Sub Populate_ListView(ByVal ListOfDocsToDisplay As List(Of DocTile))
        ' Rows are only appended here. listViewList is cleared by InitialiseUI, refresh_Click and
        ' wc_OpenReadCompleted.
        For X As Int32 = 0 To ListOfDocsToDisplay.Count - 1
            Dim ThisDoc As DocTile = ListOfDocsToDisplay.Item(X)
            ' Each row is a coloured icon followed by "Title.Type". Row X stands for item X of the
            ' list, with no heading row, unlike the tile view.
            Dim DisplayText As String = ThisDoc.Title & "." & ThisDoc.Type
            Dim FileNameContainer As New TextBlock
            FileNameContainer.Text = DisplayText
            FileNameContainer.FontSize = 24
            FileNameContainer.Foreground = New SolidColorBrush(Colors.Black)
            FileNameContainer.TextWrapping = TextWrapping.NoWrap
            FileNameContainer.Margin = New Thickness(5, 10, 0, 24)
            Dim rect As Rectangle = GetFileTypeIcon(ThisDoc.Type)
            Dim Bundle As New StackPanel
            Bundle.Orientation = Orientation.Horizontal
            Bundle.Children.Add(rect)
            Bundle.Children.Add(FileNameContainer)
            ' Tapping the icon groups rows by colour, and tapping the name opens the file.
            AddHandler rect.Tap, AddressOf FileTypeIcon_clicked
            AddHandler FileNameContainer.Tap, AddressOf FileNameContainer_Tap
            listViewList.Items.Add(Bundle)

        Next

    End Sub
    ''' <summary>
    ''' Returns a 48-pixel square in the type's colour. FileTypeIcon_clicked later compares these
    ''' colours, so two groups sharing a colour would be sorted together.
    ''' </summary>
    Private Function GetFileTypeIcon(ByVal FileType As String) As Rectangle
        Dim ThemeColor As SolidColorBrush
        Select Case (FileType.ToLowerInvariant)
            Case "docx", "doc", "txt"
                ThemeColor = New SolidColorBrush(Color.FromArgb(255, 25, 28, 141))
            Case "ppt", "pptx"
                ThemeColor = New SolidColorBrush(Color.FromArgb(255, 248, 77, 33))
            Case "xls", "xlsx"
                ThemeColor = New SolidColorBrush(Color.FromArgb(255, 49, 131, 33))
            Case "pdf"
                ThemeColor = New SolidColorBrush(Color.FromArgb(255, 227, 30, 39))
            Case "png", "jpg", "jpeg", "bmp", "tif", "tiff", "gif"
                ThemeColor = New SolidColorBrush(Colors.Magenta)
            Case "mp3", "mp4", "wmv", "wma", "wav"
                ThemeColor = New SolidColorBrush(Colors.Purple)
            Case Else
                ThemeColor = CType(Application.Current.Resources("PhoneAccentBrush"), SolidColorBrush)
        End Select
        Dim rec As New Rectangle()
        rec.Width = 48
        rec.Height = 48
        rec.Margin = New Thickness(5, 5, 15, 24)
        rec.Fill = ThemeColor
        Return rec
    End Function
    ''' <summary>
    ''' Uses listViewList.SelectedIndex with no offset, so row X opens ListDisplayed(X). This holds
    ''' only while the rows were built from the list that ListDisplayed points at.
    ''' </summary>
    Private Sub FileNameContainer_Tap(ByVal sender As Object, ByVal e As Input.GestureEventArgs)

        Dim index As Int32 = listViewList.SelectedIndex
        Dim ThisDoc As DocTile = ListDisplayed(index)
        Dim docloc As Uri = ThisDoc.url

        ' Opens the file URL in the phone's browser and leaves the download and viewing to it.
        Dim wb As New Microsoft.Phone.Tasks.WebBrowserTask
        wb.Uri = docloc
        wb.Show()
    End Sub
    ''' <summary>
    ''' Always the first tile in TileListBox. Tapping it runs refresh_Click, the same as the refresh
    ''' button.
    ''' </summary>
    Private Sub AddHubTile()
        Dim HubTile As New HubTile()
        HubTile.Title = "文件"
        HubTile.Message = "点击这个瓷砖或下面的刷新按钮，再次下载文件列表."
        HubTile.Source = New BitmapImage(New Uri("/PCFileDownload;component/Images/tileback.png", UriKind.Relative))
        AddHandler HubTile.Tap, AddressOf refresh_Click
        TileListBox.Items.Add(HubTile)
    End Sub
    Private Sub Tile_Tapped(ByVal sender As Object, ByVal e As Input.GestureEventArgs)
        Dim index As Int32 = TileListBox.SelectedIndex
        ' Skips the refresh tile at index 0. Tapping the tile at index 3 opens ListDisplayed(2).
        Dim ThisDoc As DocTile = ListDisplayed(index - 1)
        Dim docloc As Uri = ThisDoc.url

        Dim wb As New Microsoft.Phone.Tasks.WebBrowserTask
        wb.Uri = docloc
        wb.Show()
    End Sub

    Private Sub tutorial_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.NavigationService.Navigate(New Uri("/tips.xaml", UriKind.Relative))
    End Sub
    ''' <summary>
    ''' Rebuilds only when the bar holds fewer than three buttons, replacing the single refresh or
    ''' open button. An existing three-button set is kept, so switching back and forth swaps between
    ''' the two sets exactly once each way.
    ''' </summary>
    Private Sub AddEditButtons()
        If ApplicationBar.Buttons.Count < 3 Then
            ApplicationBar.Buttons.Clear()
            Dim delete As New ApplicationBarIconButton(New Uri("/Images/appbar.delete.rest.png", UriKind.Relative))
            AddHandler delete.Click, AddressOf delete_Click
            delete.Text = "删除"
            ApplicationBar.Buttons.Add(delete)

            Dim editBtn As New ApplicationBarIconButton(New Uri("/Images/appbar.edit.rest.png", UriKind.Relative))
            AddHandler editBtn.Click, AddressOf edit_Click
            editBtn.Text = "编辑"
            ApplicationBar.Buttons.Add(editBtn)

            Dim pin As New ApplicationBarIconButton(New Uri("/Images/appbar.pin.rest.png", UriKind.Relative))
            AddHandler pin.Click, AddressOf pin_Click
            pin.Text = "固定到实时瓷砖"
            ApplicationBar.Buttons.Add(pin)
        End If


    End Sub
    Private Sub delete_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Ignores the heading and the "add new" item, then runs the same three steps as the
        ' context-menu delete.
        If locations.SelectedIndex > 0 And locations.SelectedIndex <> (locations.Items.Count - 1) Then
            Dim selection As Int32 = locations.SelectedIndex
            Dim ThisHost As Host = ListOfHost(selection - 1)
            Dim SelectedHostName As String = ThisHost.HostName
            DeleteAHost(SelectedHostName)
            DeleteTheTileIfAny(SelectedHostName)
            ClearIsolatedStore(SelectedHostName)

        End If

    End Sub
    ''' <summary>
    ''' Removes every tile that belongs to the named host: the large-server tile if it was pinned
    ''' for this host, and either of the two host slots. The pinned names are read from settings
    ''' rather than from earlier state.
    ''' </summary>
    Private Sub DeleteTheTileIfAny(ByVal HostName As String)
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If settings.Contains("PinedHost") Then
            PinedHost = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost"), String)
        End If

        If settings.Contains("PinedHost2") Then
            PinedHost2 = TryCast(IsolatedStorageSettings.ApplicationSettings("PinedHost2"), String)
        End If

        If settings.Contains("HugeServer_tile") Then
            Dim HS_tile As String = TryCast(IsolatedStorageSettings.ApplicationSettings("HugeServer_tile"), String)
            If HostName = HS_tile Then
                ' The setting is removed before the tile, so no later pin check finds this host
                ' recorded as the tile owner.
                settings.Remove("HugeServer_tile")
                settings.Save()

                DeleteThisTile("/LargeServerTileHandler.xaml")
            End If
        End If

        If PinedHost = HostName Then
            DeleteThisTile("/LiveTileHandler.xaml")
            ' Also drops any setting keyed by the host name; repeating this in the caller does
            ' nothing more because ClearIsolatedStore checks Contains first.
            ClearIsolatedStore(PinedHost)
        End If

        If PinedHost2 = HostName Then
            DeleteThisTile("/LiveTileHandler_2.xaml")
            ClearIsolatedStore(PinedHost2)
        End If

    End Sub

    Private Sub DeleteThisTile(ByVal TileUri As String)
        ' Deletes the first active tile whose NavigationUri contains the given path, and does
        ' nothing if there is none.
        Dim HostTile = (From tile In ShellTile.ActiveTiles Where tile.NavigationUri.ToString().Contains(TileUri) Select tile).FirstOrDefault()
        If Not HostTile Is Nothing Then
            HostTile.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Removes a setting whose key is exactly the given name. A missing key is a no-op, so calling
    ''' it twice is harmless.
    ''' </summary>
    Private Sub ClearIsolatedStore(ByVal PinedHostName As String)
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If settings.Contains(PinedHostName) Then
            settings.Remove(PinedHostName)
            settings.Save()
        End If
    End Sub
    Private Sub edit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim selection As Int32 = locations.SelectedIndex
        ' The same guard as delete_Click: only a host block, never the heading or "add new".
        If selection > 0 And selection <> (locations.Items.Count - 1) Then
            Dim ThisHost As Host = ListOfHost(selection - 1)
            Dim SelectedHost As String = ThisHost.HostName
            Dim SelectedIP As String = ThisHost.HostIP
            Edit(SelectedHost, SelectedIP)
        End If
    End Sub
    Private Sub pin_Click(ByVal sender As Object, ByVal e As EventArgs)
        StartThePinProcess()
    End Sub
    Private Sub FileTypeIcon_clicked(ByVal sender As Object, ByVal e As Input.GestureEventArgs)
        ' Active only in the full view, where every row is on screen. Rows whose icon colour
        ' matches the tapped one stay at the left, and all others are pushed 30 pixels right; rows
        ' are indented, not reordered.
        If NumberOfFiles < FldVwLimit Then
            Dim rect As Rectangle
            rect = CType(sender, Windows.Shapes.Rectangle)
            Dim ThemeColor As SolidColorBrush = CType(rect.Fill, SolidColorBrush)
            Dim TappedColor As Color = ThemeColor.Color
            ' Colours are compared through their string form, so any two icons filled with the
            ' same ARGB value count as the same group.
            Dim ColorToCompare As String = TappedColor.ToString
            For X As Int32 = 0 To listViewList.Items.Count - 1
                Dim DocItem As StackPanel = CType(listViewList.Items(X), StackPanel)
                Dim rectEle As Rectangle = CType(DocItem.Children.Item(0), Windows.Shapes.Rectangle)
                Dim eleColor As SolidColorBrush = CType(rectEle.Fill, SolidColorBrush)
                Select Case eleColor.Color.ToString
                    Case ColorToCompare
                        rectEle.Margin = New Thickness(5, 0, 15, 24)
                    Case Else
                        rectEle.Margin = New Thickness(35, 0, 15, 24)
                End Select
            Next
        Else
            MessageBox.Show("When you have different file types, typing on this rectangle can sort your files by file type.", "Sort by color", MessageBoxButton.OK)

        End If

    End Sub
    ''' <summary>
    ''' The key "&lt;name&gt;_IsHugeServer" alone decides; for a host named "Office" the key is
    ''' "Office_IsHugeServer", and its stored value is never read.
    ''' </summary>
    Private Function IsLargeServer(ByVal HostName As String) As Boolean
        Dim isLarge As Boolean = False
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If settings.Contains(HostName & "_IsHugeServer") Then
            isLarge = True
        End If
        Return isLarge
    End Function

    ''' <summary>
    ''' Saves the host name under "HugeServer" before navigating to LargeServer.xaml, since the Uri
    ''' itself carries no host.
    ''' </summary>
    Private Sub LoadLargeServerView(ByVal HostName As String)
        Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not env.Contains("HugeServer") Then
            env.Add("HugeServer", HostName)
            env.Save()
        Else
            env("HugeServer") = HostName
            env.Save()
        End If

        Me.NavigationService.Navigate(New Uri("/LargeServer.xaml", UriKind.Relative))
    End Sub
    ''' <summary>
    ''' Writes the key that DeleteTheTileIfAny checks, so deleting this host later also removes its
    ''' large-server tile.
    ''' </summary>
    Private Sub SaveTileHost(ByVal ThisHostName As String)
        Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        If Not env.Contains("HugeServer_tile") Then
            env.Add("HugeServer_tile", ThisHostName)
            env.Save()
        Else
            env("HugeServer_tile") = ThisHostName
            env.Save()
        End If
    End Sub
    Private Sub settings_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.NavigationService.Navigate(New Uri("/settings.xaml", UriKind.Relative))
    End Sub
    ''' <summary>
    ''' The handler of the "open" button from AddRefreshBtn. With nothing selected the index is -1,
    ''' and nothing happens.
    ''' </summary>
    Private Sub OpenServer_clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Int32 = locations.SelectedIndex - 1
        If index >= 0 Then
            Dim SelectedHost As Host = ListOfHost.Item(index)
            Dim SelectedHostName As String = SelectedHost.HostName
            LoadLargeServerView(SelectedHostName)
        End If
    End Sub
    ''' <summary>
    ''' Only shows a message. The WebClient download is not cancelled, so a late response still
    ''' fills the views through wc_OpenReadCompleted.
    ''' </summary>
    Private Sub TimeOver(ByVal sender As Object, ByVal e As EventArgs)
        If Not Timer Is Nothing Then
            Timer.Stop()
            MessageBox.Show("Maybe due to incorrect IP address or too many files. You can enable File Server mode by editing this host and tick 'this is a huge file server'", "It is taking longer than usual", MessageBoxButton.OK)
        End If


    End Sub

    ''' <summary>
    ''' Writes the "Yes" marker that IsLargeServer looks for, or reports that it is already there.
    ''' Either way the host opens in LargeServer.xaml, and the bar is cleared first.
    ''' </summary>
    Private Sub SetHostAsLargeServer()
        ApplicationBar.Buttons.Clear()
        Dim index As Int32 = locations.SelectedIndex - 1
        If index >= 0 Then
            Dim SelectedHost As Host = ListOfHost.Item(index)
            Dim SelectedHostName As String = SelectedHost.HostName
            Dim env As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
            If Not env.Contains(SelectedHostName & "_IsHugeServer") Then
                env.Add(SelectedHostName & "_IsHugeServer", "Yes")
                env.Save()
            Else
                MessageBox.Show("It seems this host has been recorded as a huge server already, you may remove it and then add it again.", "Host already set as Huge Server", MessageBoxButton.OK)
            End If
            LoadLargeServerView(SelectedHostName)

        End If
    End Sub

End Class
