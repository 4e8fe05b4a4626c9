Imports System.Net.Http
Imports StandInPhone
Imports Xunit

''' <summary>Downloading a computer's list, opening a file, colour groups.</summary>
Public Class FileListTests
    Inherits PhoneTest

    ''' <summary>
    ''' Adds the computer through the add page, selects it, swipes, then taps 文件 to load its list.
    ''' Callers pass either a port from Share, which has a server behind it, or a bare FreePort,
    ''' which has none.
    ''' </summary>
    Private Sub Download(port As Integer)
        AddComputer("Office", port)
        Act("tap Office", "swipe", "tap 文件")
    End Sub

    <Fact>
    Public Sub A_short_list_shows_a_coloured_tile_and_a_row_per_file()
        StartNew()
        ' One file sits in a subfolder. LineOf needs the exact quoted text, so "plan" and
        ' "plan.pdf" can only match separate lines: one for the name without its extension and one
        ' for the full name.
        Download(Share("Report one.docx", "Docs/plan.pdf"))
        Assert.Contains("Grid #FF191C8D left 0", Screen)
        Assert.NotNull(LineOf("Report one"))
        Assert.NotNull(LineOf("plan"))
        Assert.NotNull(LineOf("Report one.docx"))
        Assert.NotNull(LineOf("plan.pdf"))
        ' Only one message may appear: the one StartNew raises on an empty start (see StartTests).
        ' Any second message, such as a hint, fails the test.
        Assert.Empty(Messages().Skip(1))
    End Sub

    <Fact>
    Public Sub At_the_limit_seven_type_folders_open_their_own_files()
        StartNew()
        SetLimit(6)
        ' The names cover an upper-case extension, a leading dot, no extension and a double
        ' extension.
        Download(Share("plan.PDF", ".profile", "README", "a.tar.gz", "Report one.docx", "cat.jpg"))
        For Each folder In {"Word", "Excel", "PPT", "PDF", "Images", "Media", "Others"}
            Assert.NotNull(LineOf(folder))
        Next
        ' Once the files are grouped, none of them appears at the top level.
        Assert.Null(LineOf("plan"))
        Act("tap PDF")
        Assert.NotNull(LineOf("plan"))
        Act("tap 文件", "tap Others")
        Assert.NotNull(LineOf(".profile"))
        Assert.NotNull(LineOf("README"))
        ' The row for a.tar.gz reads "a.tar", so only the last extension is cut off, and a .gz
        ' file lands in Others.
        Assert.NotNull(LineOf("a.tar"))
        Assert.Null(LineOf("plan"))
        Act("tap 文件", "tap Word")
        Assert.NotNull(LineOf("Report one"))
    End Sub

    <Fact>
    Public Sub One_file_below_the_limit_stays_flat()
        StartNew()
        SetLimit(3)
        Download(Share("a.txt", "b.txt"))
        Assert.Null(LineOf("Word"))
        Assert.NotNull(LineOf("a"))
    End Sub

    <Fact>
    Public Sub Over_300_files_the_hint_suggests_a_large_server()
        StartNew()
        Download(Share(Enumerable.Range(1, 301).Select(Function(i) "f" & i & ".txt").ToArray()))
        ' The check uses only the start of the newest message. The count in the hint is the number
        ' of files loaded.
        Assert.StartsWith("message: Too many files | You have loaded 301 files", Messages().Last())
        Assert.NotNull(LineOf("Word"))
    End Sub

    <Fact>
    Public Sub A_failed_request_leaves_the_time_out_hint()
        StartNew()
        ' FreePort stops its probe listener, so nothing answers on that port and the request
        ' fails.
        Download(FreePort())
        Assert.StartsWith("message: It is taking longer than usual", Messages().Last())
    End Sub

    <Fact>
    Public Sub Tapping_a_tile_or_a_name_opens_the_file_in_the_browser()
        StartNew()
        Download(Share("Report one.docx", "plan.pdf"))
        Act("tap Report one")
        ' The browser log line carries the URL after the "browser opens " prefix.
        Dim opened As String = Device.Log.Last().Replace("browser opens ", "")
        Assert.EndsWith("/Report%20one.docx", opened)
        Using client As New HttpClient()
            Assert.Equal("Report one.docx", client.GetStringAsync(opened).Result)
        End Using
        ' The second open taps the row with the full name rather than the short one.
        Act("back", "tap 文件", "tap plan.pdf")
        Assert.EndsWith("/plan.pdf", Device.Log.Last())
    End Sub

    <Fact>
    Public Sub Tapping_a_colour_square_moves_other_colours_aside_only_in_the_flat_view()
        StartNew()
        Download(Share("a.docx", "b.pdf", "c.txt"))
        ' NumberOf returns the number the screen puts before the first element of that colour. The
        ' tap is sent to that number.
        Act("tap " & NumberOf("Rectangle #FF191C8D"))
        ' After the tap, squares of another colour shift to left 35, and squares of the tapped
        ' colour stay where they were.
        Assert.Contains("Rectangle #FFE31E27 left 35", Screen)
        Assert.DoesNotContain("Rectangle #FF191C8D left 35", Screen)
        ' This second StartNew wipes the phone data. The first share's server keeps running until
        ' Dispose stops every server.
        StartNew()
        SetLimit(2)
        Download(Share("a.docx", "b.pdf"))
        Act("tap PDF")
        ' Inside a type folder the same tap only gives the sort-by-colour message.
        Act("tap " & NumberOf("Rectangle #FFE31E27"))
        Assert.StartsWith("message: Sort by color", Messages().Last())
    End Sub

End Class
