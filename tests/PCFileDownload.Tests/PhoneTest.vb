Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Net
Imports System.Net.Sockets
Imports Hfs
Imports StandInPhone
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the app on the stand-in phone, which keeps its store in a folder of the tests' own, and
''' shares folders the tests make through the HFS stand-in.
''' </summary>
Public MustInherit Class PhoneTest
    Implements IDisposable

    Private Shared ReadOnly PhoneData As String = MakePhoneData()
    Private ReadOnly Servers As New List(Of HfsServer)
    ''' <summary>The folder Share made last.</summary>
    Protected SharedFolder As String

    Private Shared Function MakePhoneData() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "phone-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", folder)
        Return folder
    End Function

    ''' <summary>Starts the app as just installed: nothing saved and nothing pinned.</summary>
    Protected Sub StartNew()
        If Directory.Exists(PhoneData) Then Directory.Delete(PhoneData, True)
        Restart()
    End Sub

    ''' <summary>Starts the app again in a new process, as it were: what it saved stays.</summary>
    Protected Sub Restart()
        GetType(App).GetField("_viewModel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Device.Start(GetType(App).Assembly)
    End Sub

    Protected Sub Act(ParamArray gestures As String())
        For Each gesture In gestures
            Device.Gesture(gesture)
        Next
    End Sub

    Protected ReadOnly Property Screen As String
        Get
            Return Device.Screen()
        End Get
    End Property

    ''' <summary>The screen's line showing the text, or Nothing.</summary>
    Protected Function LineOf(text As String) As String
        Return Screen.Split(ControlChars.Lf).FirstOrDefault(Function(l) l.Contains("""" & text & """"))
    End Function

    ''' <summary>The number the screen gives the first element whose line holds the text.</summary>
    Protected Function NumberOf(text As String) As String
        Return Screen.Split(ControlChars.Lf).First(Function(l) l.Contains(text)).Trim().Split(" "c)(0)
    End Function

    Protected Function Messages() As List(Of String)
        Return Device.Log.Where(Function(l) l.StartsWith("message: ")).ToList()
    End Function

    Protected Function Setting(key As String) As String
        Dim settings = IsolatedStorageSettings.ApplicationSettings
        Return If(settings.Contains(key), CStr(settings(key)), Nothing)
    End Function

    ''' <summary>The first line of UserPC/name.txt, or Nothing when the computer is not saved.</summary>
    Protected Function Saved(name As String) As String
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            If Not store.FileExists("UserPC/" & name & ".txt") Then Return Nothing
            Using reader As New StreamReader(store.OpenFile("UserPC/" & name & ".txt", FileMode.Open, FileAccess.Read))
                Return reader.ReadLine()
            End Using
        End Using
    End Function

    ''' <summary>Shares a new folder holding the files (each holding its own name) and gives the port.</summary>
    Protected Function Share(ParamArray files As String()) As Integer
        SharedFolder = Path.Combine(Path.GetTempPath(), "share-" & Guid.NewGuid().ToString("N"))
        For Each name In files
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(SharedFolder, name)))
            File.WriteAllText(Path.Combine(SharedFolder, name), name)
        Next
        Dim port As Integer = FreePort()
        Servers.Add(New HfsServer(SharedFolder, port))
        Return port
    End Function

    Protected Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>Adds a computer on this machine through AddNew, as the user does.</summary>
    Protected Sub AddComputer(name As String, port As Integer, Optional large As Boolean = False)
        Act("tap 添加新的...", "type PCName " & name, "type IP_1 127", "type IP_2 0", "type IP_3 0", "type IP_4 1", "type Port " & port)
        If large Then Act("tick CheckBox1")
        Act("button add")
    End Sub

    ''' <summary>Sets the per-view limit through the settings page.</summary>
    Protected Sub SetLimit(limit As Integer)
        Act("menu settings", "tick ToggleSwitch1", "type LimitBox " & limit, "button save")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Servers.ForEach(Sub(s) s.Stop())
    End Sub

End Class
