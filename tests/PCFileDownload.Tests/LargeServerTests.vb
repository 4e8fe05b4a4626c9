Imports StandInPhone
Imports Xunit

''' <summary>A large server browsed folder by folder.</summary>
Public Class LargeServerTests
    Inherits PhoneTest

    ''' <summary>
    ''' Ticking large makes the computer open through "button open" onto the LargeServer page, not
    ''' through the 文件 item.
    ''' </summary>
    Private Sub Open(port As Integer)
        AddComputer("Big", port, large:=True)
        Act("tap Big", "swipe", "button open")
    End Sub

    <Fact>
    Public Sub A_large_server_is_browsed_folder_by_folder()
        StartNew()
        Open(Share("Docs/Deep/a.tar.gz", "Docs/plan.pdf", "Report one.docx"))
        Assert.StartsWith("== LargeServer", Screen)
        ' The current directory text is shown in lower case with a trailing slash, even though the
        ' computer is "Big" and the folder is "Docs".
        Assert.Contains("TextBlock currentdir ""big/""", Screen)
        Assert.Contains("TextBlock ""Docs"" bold", Screen)
        Act("tap Docs", "tap Deep")
        Assert.Contains("TextBlock currentdir ""big/docs/deep/""", Screen)
        Assert.NotNull(LineOf("a.tar.gz"))
        ' "up" climbs one level, from big/docs/deep/ back to big/docs/.
        Act("button up")
        Assert.Contains("TextBlock currentdir ""big/docs/""", Screen)
        Act("tap plan.pdf")
        ' The opened URL keeps the folder's real case, unlike the lower-case text shown for the
        ' current directory.
        Assert.EndsWith("/Docs/plan.pdf", Device.Log.Last())
        Act("back", "button home")
        Assert.NotNull(LineOf("Report one.docx"))
        ' After tapping a colour tile, refresh reloads the current folder, which home has set back
        ' to the root.
        Act("tap " & NumberOf("Grid #FF191C8D"), "button refresh")
        Assert.Contains("TextBlock currentdir ""big/""", Screen)
        ' "up" at the root goes nowhere. The refresh that follows still shows the root's files.
        Act("button up", "button refresh")
        Assert.Contains("TextBlock currentdir ""big/""", Screen)
        Assert.NotNull(LineOf("Report one.docx"))
    End Sub

    <Fact>
    Public Sub Colour_groups_move_other_colours_aside()
        StartNew()
        Open(Share("Docs/x.txt", "a.docx", "b.pdf"))
        ' Unlike the flat view, which uses Rectangle squares, this page uses Grid tiles. The tiles
        ' of the other two colours shift to left 35 and the tapped colour stays put.
        Act("tap " & NumberOf("Grid #FF191C8D"))
        Assert.Contains("Grid #FFE31E27 left 35", Screen)
        Assert.Contains("Grid #FFFFA500 left 35", Screen)
        Assert.DoesNotContain("Grid #FF191C8D left 35", Screen)
    End Sub

    <Fact>
    Public Sub A_folder_page_without_a_listing_sends_it_back_to_the_root_and_an_empty_root_says_so_once()
        StartNew()
        Open(Share("Empty/.keep", "a.docx"))
        ' Deleting the only file after the share leaves Empty as a bare folder, while the root
        ' listing that showed it is already on screen.
        IO.File.Delete(IO.Path.Combine(SharedFolder, "Empty/.keep"))
        Act("tap Empty")
        Assert.StartsWith("message: Empty directory", Messages().Last())
        ' The failed folder sends the page back to big/, and the root's files are still listed.
        Assert.Contains("TextBlock currentdir ""big/""", Screen)
        Assert.NotNull(LineOf("a.docx"))
        ' Recreating the share as an empty folder leaves the root with nothing to list.
        IO.Directory.Delete(SharedFolder, True)
        IO.Directory.CreateDirectory(SharedFolder)
        ' The computer is pinned through the hold menu and its tile is opened, so a second page
        ' meets the empty root.
        Act("button refresh", "back", "hold Big", "pick 固定到开始屏幕", "tile 2")
        Assert.StartsWith("== LargeServerTileHandler", Screen)
        ' Exactly 3 messages are allowed, one of them from the Empty folder, so any repeated
        ' report from the empty root fails the test.
        Assert.Equal(3, Messages().FindAll(Function(m) m.StartsWith("message: Empty directory")).Count)
    End Sub

End Class
