Imports StandInPhone
Imports Xunit

''' <summary>Settings, tips and coming back to the app.</summary>
Public Class SettingsTipsTests
    Inherits PhoneTest

    <Fact>
    Public Sub Settings_switch_the_limit_on_and_save_it()
        StartNew()
        Act("menu settings")
        ' While the switch is off, the box shows 50 and is disabled.
        Assert.Contains("TextBox LimitBox = ""50"" (disabled)", Screen)
        Act("tick ToggleSwitch1")
        ' Ticking the switch saves 50 before save is pressed.
        Assert.Equal("50", Setting("FldVwLimit"))
        Act("type LimitBox 20", "button save")
        Assert.Equal("20", Setting("FldVwLimit"))
        Assert.StartsWith("== MainPage", Screen)
        Act("menu settings", "untick ToggleSwitch1")
        ' Unticking removes the setting rather than saving a value.
        Assert.Null(Setting("FldVwLimit"))
    End Sub

    <Fact>
    Public Sub A_limit_over_50_or_not_a_number_puts_50_back_and_saves_nothing()
        StartNew()
        ' 51 is refused. The box goes back to 50, 50 is saved, and the page stays on settings.
        Act("menu settings", "tick ToggleSwitch1", "type LimitBox 51", "button save")
        Assert.StartsWith("message: Limit too high", Messages().Last())
        Assert.Contains("TextBox LimitBox = ""50""", Screen)
        Assert.Equal("50", Setting("FldVwLimit"))
        Assert.StartsWith("== settings", Screen)
        ' Typing no value leaves the box empty. This non-number is handled the same way as 51.
        Act("type LimitBox", "button save")
        Assert.Contains("TextBox LimitBox = ""50""", Screen)
        Assert.Equal("50", Setting("FldVwLimit"))
    End Sub

    <Fact>
    Public Sub Reset_clears_every_setting_and_computer_and_a_tile_left_pinned_says_so()
        StartNew()
        AddComputer("Home", 8081)
        AddComputer("Office", 8080, large:=True)
        ' Home is pinned as tile 2 before the reset, and the reset happens with Office selected.
        Act("tap Home", "button 3", "back", "tap Office", "menu settings", "tap Reset app")
        Assert.Null(Saved("Office"))
        Assert.Null(Setting("LastHost"))
        Assert.Null(Setting("Office_IsHugeServer"))
        Assert.Contains("message: App has been reset | You can now start all over again", Messages())
        Restart()
        Assert.Null(LineOf("Office"))
        ' The reset leaves tile 2 on the start screen, so opening it finds no saved host and
        ' reports an invalid IP.
        Act("tile 2")
        Assert.StartsWith("message: Invalid host IP address", Messages().Last())
    End Sub

    <Fact>
    Public Sub Tips_show_the_help_and_the_tutorial_opens_in_the_browser()
        StartNew()
        Act("menu tips")
        Assert.Contains("1.   Download HFS", Screen)
        Act("tap A video tutorial")
        Assert.Equal("browser opens http://video.example/tutorial", Device.Log.Last())
    End Sub

    <Fact>
    Public Sub Coming_back_from_the_browser_loads_the_view_model()
        StartNew()
        Act("menu tips", "tap A video tutorial")
        ' The view model stays unloaded while the browser is open, and loads only on coming back.
        Assert.False(App.ViewModel.IsDataLoaded)
        Act("back")
        Assert.True(App.ViewModel.IsDataLoaded)
        Assert.StartsWith("== tips", Screen)
        ' The link appears once, so loading again on return does not duplicate the help.
        Assert.Single(Screen.Split(ControlChars.Lf).Where(Function(l) l.Contains("A video tutorial")))
    End Sub

End Class
