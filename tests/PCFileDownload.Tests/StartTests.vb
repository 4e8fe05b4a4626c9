Imports Xunit

Public Class StartTests
    Inherits PhoneTest

    <Fact>
    Public Sub Start_with_nothing_saved_shows_MainPage_and_says_so()
        ' StartNew deletes the phone data first, so this start must show the empty-list message.
        StartNew()
        Assert.StartsWith("== MainPage", Screen)
        Assert.NotNull(LineOf("地址"))
        Assert.NotNull(LineOf("添加新的..."))
        Assert.Contains("message: 您的服务器现在是空 | 您可以添加和保存添加新的主机服务器上的信息...下面.", Messages())
    End Sub

End Class
