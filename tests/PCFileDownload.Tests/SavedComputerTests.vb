Imports Xunit

''' <summary>Adding, choosing, editing and deleting a computer.</summary>
Public Class SavedComputerTests
    Inherits PhoneTest

    <Fact>
    Public Sub Adding_a_computer_saves_its_file_list_address()
        StartNew()
        AddComputer("Office", 8080)
        ' The first line of the saved file is the recursive list URL, built from the four IP boxes
        ' and the port.
        Assert.Equal("http://127.0.0.1:8080/~files.lst?recursive", Saved("Office"))
        Assert.StartsWith("== MainPage", Screen)
        Assert.NotNull(LineOf("Office"))
    End Sub

    <Fact>
    Public Sub Adding_saves_nothing_without_a_name_or_with_a_bad_address()
        StartNew()
        ' Three adds that must save nothing: an empty name, port 99999 (beyond the 65535 limit for
        ' TCP ports), and a name and port typed with no IP boxes filled.
        AddComputer("", 8080)
        AddComputer("Office", 99999)
        Act("tap 添加新的...", "type PCName Office", "type Port 8080", "button add")
        ' Saved("") looks for the file UserPC/.txt.
        Assert.Null(Saved(""))
        Assert.Null(Saved("Office"))
        Assert.StartsWith("== MainPage", Screen)
    End Sub

    <Fact>
    Public Sub Ticking_large_marks_the_computer_and_unticking_clears_it()
        StartNew()
        AddComputer("Big", 8080, large:=True)
        Assert.Equal("Yes", Setting("Big_IsHugeServer"))
        ' Ticking and then unticking the box clears the large mark straight away, even though the
        ' page is then cancelled.
        Act("tap 添加新的...", "type PCName Big", "tick CheckBox1", "untick CheckBox1", "button cancel")
        Assert.Null(Setting("Big_IsHugeServer"))
    End Sub

    <Fact>
    Public Sub Tapping_a_computer_selects_it_toggles_its_address_and_is_remembered()
        StartNew()
        AddComputer("Home", 8080)
        AddComputer("Office", 8081)
        Act("tap Office")
        Assert.Equal("Office", Setting("LastHost"))
        ' The selected row is marked with "*", and its address text takes colour #FF0094FF while
        ' other rows stay #FF000000.
        Assert.EndsWith("* TextBlock ""http://127.0.0.1:8081"" #FF0094FF", LineOf("http://127.0.0.1:8081").TrimEnd())
        Assert.Contains("TextBlock ""Home"" #FF000000", Screen)
        ' Tapping the address switches the row back to showing its name.
        Act("tap http://127.0.0.1:8081")
        Assert.Contains("* TextBlock ""Office""", Screen)
        ' Restart keeps the store, so LastHost selects Office again.
        Restart()
        Assert.Contains("* TextBlock ""Office""", Screen)
    End Sub

    <Fact>
    Public Sub Editing_opens_the_computer_filled_in_and_saves_it_under_the_same_name()
        StartNew()
        AddComputer("Office", 8080, large:=True)
        Act("tap Office", "button 编辑")
        Assert.StartsWith("== EditHost", Screen)
        Assert.Contains("TextBox PCName = ""Office""", Screen)
        Assert.Contains("TextBox IP_1 = ""127""", Screen)
        Assert.Contains("TextBox IP_4 = ""1""", Screen)
        ' The edit page restores the large tick as well as the name and the IP boxes.
        Assert.Contains("CheckBox CheckBox1 [x]", Screen)
        Act("type Port 9090", "button save")
        ' Saving under the same name overwrites the file with the new port.
        Assert.Equal("http://127.0.0.1:9090/~files.lst?recursive", Saved("Office"))
        Assert.StartsWith("== MainPage", Screen)
    End Sub

    <Fact>
    Public Sub Renaming_drops_the_old_file_and_its_tile_and_cancel_or_a_failed_save_keeps_everything()
        StartNew()
        AddComputer("Office", 8080)
        Act("tap Office", "button 固定到实时瓷砖", "back")
        ' Cancel after typing a new name must leave the file and the tile as they were.
        Act("hold Office", "pick edit", "type PCName Work", "button cancel")
        ' A name with "/" cannot become a file name. The save fails with a message, and the old
        ' file and its tile stay.
        Act("hold Office", "pick edit", "type PCName a/b", "button save")
        Assert.StartsWith("message: Failed to save this host", Messages().Last())
        Assert.NotNull(Saved("Office"))
        Assert.Contains("LiveTileHandler", Screen)
        ' A successful rename deletes Office's file and unpins its tile.
        Act("hold Office", "pick edit", "type PCName Work", "button save")
        Assert.Null(Saved("Office"))
        Assert.Equal("http://127.0.0.1:8080/~files.lst?recursive", Saved("Work"))
        Assert.DoesNotContain("LiveTileHandler", Screen)
        Assert.NotNull(LineOf("Work"))
        AddComputer("Home", 8081)
        ' Renaming onto an existing name replaces Home's file with Work's address (port 8080, not
        ' Home's 8081).
        Act("hold Work", "pick edit", "type PCName Home", "button save")
        Assert.Null(Saved("Work"))
        Assert.Equal("http://127.0.0.1:8080/~files.lst?recursive", Saved("Home"))
    End Sub

    <Fact>
    Public Sub Deleting_removes_the_row_the_file_and_the_tile()
        StartNew()
        AddComputer("Home", 8080)
        AddComputer("Office", 8081)
        ' Office is pinned first, so the delete can be seen removing its tile as well.
        Act("tap Office", "button 固定到实时瓷砖", "back", "button 删除")
        Assert.Null(Saved("Office"))
        Assert.Null(LineOf("Office"))
        Assert.DoesNotContain("LiveTileHandler", Screen)
        Act("hold Home", "pick delete")
        Assert.Null(Saved("Home"))
        ' Deleting the last computer raises the same empty-list message seen on a fresh start.
        Assert.Equal("message: 您的服务器现在是空 | 您可以添加和保存添加新的主机服务器上的信息...下面.", Messages().Last())
    End Sub

End Class
