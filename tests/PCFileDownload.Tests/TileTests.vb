Imports StandInPhone
Imports Xunit

''' <summary>Pinning computers to the start screen and opening their tiles.</summary>
Public Class TileTests
    Inherits PhoneTest

    <Fact>
    Public Sub Pinning_fills_the_first_slot_then_the_second()
        StartNew()
        AddComputer("Home", 8080)
        AddComputer("Office", 8081)
        ' Pinning with no computer selected only raises the no-selection message.
        Act("button 固定到实时瓷砖")
        Assert.StartsWith("message: 没有选中主机", Messages().Last())
        ' Home is pinned with the main button after being selected. Office is pinned through the
        ' hold menu, which needs no selection.
        Act("tap Home", "button 固定到实时瓷砖", "back", "hold Office", "pick 固定到开始屏幕", "back")
        ' The first pin takes slot 2 with LiveTileHandler.xaml and the second takes slot 3 with
        ' LiveTileHandler_2.xaml. Each is recorded under its own setting key.
        Assert.Contains("[2] Home /LiveTileHandler.xaml  [3] Office /LiveTileHandler_2.xaml", Screen)
        Assert.Equal("Home", Setting("PinedHost"))
        Assert.Equal("Office", Setting("PinedHost2"))
    End Sub

    <Fact>
    Public Sub A_third_pin_asks_to_remove_the_last_tile_OK_repins_and_Cancel_keeps_them()
        StartNew()
        AddComputer("Home", 8080)
        AddComputer("Office", 8081)
        AddComputer("Work", 8082)
        ' "button 3" pins the selected computer. After two pins, a third attempt raises the
        ' maximum-tiles prompt.
        Act("tap Home", "button 3", "back", "tap Office", "button 3", "back", "cancel", "tap Work", "button 3")
        Assert.StartsWith("message: Maximum number of tiles reached", Messages().Last())
        Assert.Contains("[2] Home /LiveTileHandler.xaml  [3] Office /LiveTileHandler_2.xaml", Screen)
        ' OK replaces the second slot with Work and leaves slot 2 untouched.
        Act("ok", "button 3", "back")
        Assert.Contains("[2] Home /LiveTileHandler.xaml  [3] Work /LiveTileHandler_2.xaml", Screen)
        Assert.Equal("Work", Setting("PinedHost2"))
    End Sub

    <Fact>
    Public Sub A_large_server_is_pinned_as_its_own_tile()
        StartNew()
        AddComputer("Big", 8080, large:=True)
        Act("tap Big", "button 3", "back")
        ' A large server gets LargeServerTileHandler.xaml and is recorded under HugeServer_tile,
        ' not PinedHost.
        Assert.Contains("[2] Big /LargeServerTileHandler.xaml", Screen)
        Assert.Equal("Big", Setting("HugeServer_tile"))
    End Sub

    <Fact>
    Public Sub A_computers_tile_loads_its_files_counts_them_and_opens_the_first()
        StartNew()
        AddComputer("Home", Share("a.docx", "b.pdf", "c.jpg"))
        Act("tap Home", "button 3", "tile 2")
        Assert.StartsWith("== LiveTileHandler", Screen)
        ' Opening the tile loads the list and writes its file count, 3 here, onto the tile.
        Assert.Contains("[2] Home /LiveTileHandler.xaml (3)", Screen)
        ' Line index 3 of the screen holds the Files hub tile.
        Assert.Contains("HubTile ""Files""", Screen.Split(ControlChars.Lf)(3))
        ' The first Grid of that colour is the one for a.docx, and tapping it opens that file.
        Act("tap " & NumberOf("Grid #FF191C8D"))
        Assert.EndsWith("/a.docx", Device.Log.Last())
        ' Refresh reloads the list, so c.jpg shows again by its short name.
        Act("back", "button refresh")
        Assert.NotNull(LineOf("c"))
    End Sub

    <Fact>
    Public Sub The_second_tile_shows_type_folders_at_the_limit()
        StartNew()
        ' A limit of 2 with two files makes the second tile group by type. Home on 8080 has no
        ' server and only fills slot 2.
        SetLimit(2)
        AddComputer("Home", 8080)
        AddComputer("Office", Share("a.docx", "b.pdf"))
        Act("tap Home", "button 3", "back", "tap Office", "button 3", "tile 3")
        Assert.StartsWith("== LiveTileHandler_2", Screen)
        Assert.Contains("[3] Office /LiveTileHandler_2.xaml (2)", Screen)
        Act("tap PDF", "tap b")
        Assert.EndsWith("/b.pdf", Device.Log.Last())
    End Sub

    <Fact>
    Public Sub A_large_servers_tile_browses_it_folder_by_folder()
        StartNew()
        AddComputer("Big", Share("Docs/plan.pdf", "a.docx"), large:=True)
        ' A large server's tile opens the folder-by-folder page directly, with no main page in
        ' between.
        Act("tap Big", "button 3", "tile 2")
        Assert.StartsWith("== LargeServerTileHandler", Screen)
        Act("tap Docs")
        Assert.Contains("TextBlock currentdir ""big/docs/""", Screen)
        Act("tap plan.pdf")
        Assert.EndsWith("/Docs/plan.pdf", Device.Log.Last())
        ' "up" at the root stays at big/, and refresh keeps the root's files.
        Act("back", "button up", "button refresh")
        Assert.Contains("TextBlock currentdir ""big/""", Screen)
        Assert.NotNull(LineOf("a.docx"))
    End Sub

End Class
