' The stand-in phone itself: starts the app, runs its one UI thread (handlers, WebClient completions and
' timer ticks in turn), shows the current page as text and acts out the user's gestures.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Xml.Linq
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Namespace StandInPhone

    Public NotInheritable Class Device
        Private Shared ReadOnly Work As New BlockingCollection(Of Action)
        Private Shared Pending As Integer
        Friend Shared Frame As PhoneApplicationFrame
        Friend Shared Tiles As New List(Of ShellTile)
        Private Shared OpenMenu As ContextMenu

        ''' <summary>What the phone said or did besides the page: messages, the browser, the start screen.</summary>
        Public Shared ReadOnly Log As New List(Of String)
        ''' <summary>Called with each line of the log as it is written.</summary>
        Public Shared Echo As Action(Of String)
        ''' <summary>Answers for OK/Cancel messages, taken in turn; when none is queued AskUser is called.</summary>
        Public Shared ReadOnly Answers As New Queue(Of MessageBoxResult)
        Public Shared AskUser As Func(Of MessageBoxResult)
        Public Shared Property InBackground As Boolean
        Public Shared Property Closed As Boolean

        ''' <summary>Starts the app as a tap on its start tile does: App, Launching, then the manifest's start page.</summary>
        Public Shared Sub Start(app As Assembly)
            Dim job As Action = Nothing
            While Work.TryTake(job)
            End While
            Pending = 0 : Log.Clear() : Answers.Clear() : OpenMenu = Nothing
            InBackground = False : Closed = False
            Application.Current = Nothing : PhoneApplicationService.Current = Nothing
            IsolatedStorageSettings.Forget()
            SynchronizationContext.SetSynchronizationContext(New UiContext())

            Dim manifest As XDocument
            Using stream = app.GetManifestResourceStream("WMAppManifest.xml")
                manifest = XDocument.Load(stream)
            End Using
            Dim task = manifest.Descendants().First(Function(e) e.Name.LocalName = "DefaultTask")
            LoadTiles(manifest.Descendants().First(Function(e) e.Name.LocalName = "App").Attribute("Title").Value)

            Run(Sub()
                    Activator.CreateInstance(app.GetTypes().First(Function(t) t.IsSubclassOf(GetType(Application))))
                    PhoneApplicationService.Current?.RaiseLaunching()
                    Frame.Navigate(New Uri("/" & task.Attribute("NavigationPage").Value, UriKind.Relative))
                End Sub)
            RunUntilIdle()
        End Sub

        Friend Shared Sub Post(job As Action)
            Work.Add(job)
        End Sub

        Friend Shared Sub TimerStarted()
            Interlocked.Increment(Pending)
        End Sub

        Friend Shared Sub TimerStopped()
            Interlocked.Decrement(Pending)
        End Sub

        ''' <summary>Runs the UI thread's work until none is queued and no request or timer is still running.</summary>
        Private Shared Sub RunUntilIdle()
            Do
                Dim job As Action = Nothing
                ' Start and Gesture return only when no timer or request is counted as running, so
                ' a timer the app never stops keeps them waiting here, whereas on the phone the
                ' user can go on acting while a timer runs.
                If Work.TryTake(job, If(Pending > 0, 50, 0)) Then
                    Run(job)
                ElseIf Pending = 0 AndAlso Work.Count = 0 Then
                    Exit Do
                End If
            Loop
        End Sub

        ''' <summary>An error the app's handler leaves unhandled ends the app, as on the phone.</summary>
        Private Shared Sub Run(job As Action)
            Try
                job()
            Catch ex As Exception
                If Application.Current IsNot Nothing AndAlso Application.Current.RaiseUnhandled(ex) Then Return
                Closed = True
                Say("the app stopped: " & ex.Message)
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex).Throw()
            End Try
        End Sub

        Private Shared Sub Say(line As String)
            Log.Add(line)
            Echo?.Invoke(line)
        End Sub

        Friend Shared Function ShowMessage(text As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Say("message: " & caption & If(caption = "", "", " | ") & text & If(button = MessageBoxButton.OKCancel, " [OK/Cancel]", ""))
            ' A message with only OK returns at once, whereas on the phone MessageBox.Show blocks
            ' until the user dismisses it.
            If button = MessageBoxButton.OK Then Return MessageBoxResult.OK
            If Answers.Count > 0 Then Return Answers.Dequeue()
            ' With no answer queued and no AskUser set, an OK/Cancel message is taken as OK,
            ' whereas the phone waits for the user to choose.
            Return If(AskUser Is Nothing, MessageBoxResult.OK, AskUser())
        End Function

        Friend Shared Sub GoToBackground(reason As String)
            Say(reason)
            InBackground = True
            PhoneApplicationService.Current?.RaiseDeactivated()
        End Sub

        Private Shared Sub ComeBack()
            InBackground = False
            PhoneApplicationService.Current?.RaiseActivated()
        End Sub

        ''' <summary>
        ''' Acts out one gesture: tap X, hold X, pick TEXT, type X TEXT, tick X, untick X, swipe, button X,
        ''' menu X, back, tile N, and ok or
        ''' cancel for the next message that asks. X is an element's number on the screen, its name or its text.
        ''' </summary>
        Public Shared Sub Gesture(line As String)
            Dim words As String() = line.Trim().Split({" "c}, 2)
            Dim rest As String = If(words.Length > 1, words(1).Trim(), "")
            Dim verb As String = words(0).ToLowerInvariant()
            Dim act As Action
            Select Case verb
                Case "tap"
                    Dim element = Find(rest)
                    act = Sub()
                              ' IsEnabled is not checked, so a disabled button still raises Click
                              ' here, unlike the phone, where a disabled button ignores taps.
                              If TypeOf element Is Button Then CType(element, Button).RaiseClick() : Return
                              SelectItemOf(element)
                              Bubble(element, Sub(e, args) e.RaiseTap(args))
                          End Sub
                Case "hold"
                    Dim element = Find(rest)
                    act = Sub()
                              Bubble(element, Sub(e, args) e.RaiseHold(args))
                              Dim holder As Object = element
                              While holder IsNot Nothing AndAlso OpenMenu Is Nothing
                                  OpenMenu = ContextMenuService.GetContextMenu(holder)
                                  holder = CType(holder, UIElement).Parent
                              End While
                          End Sub
                Case "pick"
                    If OpenMenu Is Nothing Then Throw New ArgumentException("no context menu is open")
                    Dim item = OpenMenu.Items.OfType(Of MenuItem).FirstOrDefault(Function(m) CStr(m.Header) = rest)
                    If item Is Nothing Then Throw New ArgumentException("no menu item " & rest)
                    act = AddressOf item.RaiseClick
                Case "type"
                    Dim parts As String() = rest.Split({" "c}, 2)
                    Dim box = TryCast(Find(parts(0)), TextBox)
                    If box Is Nothing Then Throw New ArgumentException(parts(0) & " is not a text box")
                    act = Sub()
                              ' The box gets focus and its new text even when IsEnabled is False,
                              ' unlike the phone, where a disabled text box cannot be focused or
                              ' typed into.
                              box.RaiseGotFocus()
                              box.Text = If(parts.Length > 1, parts(1), "")
                          End Sub
                Case "tick", "untick"
                    Dim box = TryCast(Find(rest), ToggleButton)
                    If box Is Nothing Then Throw New ArgumentException(rest & " cannot be ticked")
                    Dim ticked As Boolean = verb = "tick"
                    ' A disabled toggle is ticked or unticked here too, whereas the phone ignores
                    ' taps on a disabled control.
                    act = Sub() box.IsChecked = ticked
                Case "swipe"
                    Dim panorama = Elements().Select(Function(p) p.Key).OfType(Of Panorama)().FirstOrDefault()
                    If panorama Is Nothing Then Throw New ArgumentException("this page has no panorama")
                    act = AddressOf panorama.Swipe
                Case "button", "menu"
                    Dim bar = CType(Frame.Content, PhoneApplicationPage).ApplicationBar
                    Dim items As List(Of ApplicationBarMenuItem) = If(verb = "button", bar?.Buttons, bar?.MenuItems)?.Cast(Of ApplicationBarMenuItem)().ToList()
                    Dim number As Integer
                    Dim item = If(Integer.TryParse(rest, number), items?.ElementAtOrDefault(number - 1), items?.FirstOrDefault(Function(b) b.Text = rest))
                    If item Is Nothing Then Throw New ArgumentException("no app bar " & verb & " " & rest)
                    act = AddressOf item.RaiseClick
                Case "back"
                    act = Sub()
                              If InBackground Then
                                  ComeBack()
                                  ' As on the phone, the page the app left is loaded again when it comes back.
                                  CType(Frame.Content, FrameworkElement).RaiseLoaded()
                              ElseIf Frame.CanGoBack Then
                                  Frame.GoBack()
                              Else
                                  PhoneApplicationService.Current?.RaiseClosing()
                                  Closed = True
                              End If
                          End Sub
                Case "tile"
                    Dim tile = Tiles.ElementAtOrDefault(CInt(Val(rest)) - 1)
                    If tile Is Nothing Then Throw New ArgumentException("no start tile " & rest)
                    act = Sub()
                              If Not InBackground Then GoToBackground("start screen")
                              ComeBack()
                              If tile.NavigationUri.OriginalString <> "/" Then Frame.Navigate(tile.NavigationUri)
                          End Sub
                Case "ok", "cancel"
                    Answers.Enqueue(If(verb = "ok", MessageBoxResult.OK, MessageBoxResult.Cancel))
                    act = Sub()
                          End Sub
                Case Else
                    Throw New ArgumentException("unknown gesture " & words(0))
            End Select
            ' Any gesture closes an open context menu; hold may open one.
            OpenMenu = Nothing
            Run(act)
            RunUntilIdle()
        End Sub

        Private Shared Sub SelectItemOf(element As Object)
            Dim child As Object = element
            While TypeOf child Is UIElement
                Dim list = TryCast(CType(child, UIElement).Parent, ListBox)
                If list IsNot Nothing Then
                    list.SelectedIndex = list.Items.IndexOf(child)
                    Return
                End If
                child = CType(child, UIElement).Parent
            End While
        End Sub

        ''' <summary>Raises the gesture on the element, then on each element it stands in, until one handles it.</summary>
        Private Shared Sub Bubble(element As Object, raise As Action(Of UIElement, GestureEventArgs))
            Dim args As New GestureEventArgs()
            While TypeOf element Is UIElement AndAlso Not args.Handled
                raise(CType(element, UIElement), args)
                element = CType(element, UIElement).Parent
            End While
        End Sub

        ''' <summary>The current page's elements in screen order, each with its depth.</summary>
        Private Shared Function Elements() As List(Of KeyValuePair(Of Object, Integer))
            Dim found As New List(Of KeyValuePair(Of Object, Integer))
            Dim walk As Action(Of Object, Integer) = Nothing
            walk = Sub(element, depth)
                       found.Add(New KeyValuePair(Of Object, Integer)(element, depth))
                       For Each inner In CType(element, UIElement).Inside()
                           walk(inner, depth + 1)
                       Next
                   End Sub
            If TypeOf Frame?.Content Is UIElement Then
                For Each inner In CType(Frame.Content, UIElement).Inside()
                    walk(inner, 0)
                Next
            End If
            Return found
        End Function

        Private Shared Function Find(what As String) As Object
            Dim all = Elements().Select(Function(p) p.Key).ToList()
            Dim number As Integer
            Dim found As Object = If(Integer.TryParse(what, number), all.ElementAtOrDefault(number - 1),
                all.FirstOrDefault(Function(e) TypeOf e Is FrameworkElement AndAlso CType(e, FrameworkElement).Name = what))
            If found Is Nothing Then found = all.FirstOrDefault(Function(e) Label(e) = what)
            If found Is Nothing Then Throw New ArgumentException("nothing on the page is " & what)
            Return found
        End Function

        Private Shared Function Label(element As Object) As String
            If TypeOf element Is TextBlock Then Return CType(element, TextBlock).Text
            If TypeOf element Is TextBox Then Return CType(element, TextBox).Text
            If TypeOf element Is HubTile Then Return CType(element, HubTile).Title
            If TypeOf element Is ToggleSwitch Then Return CStr(CType(element, ToggleSwitch).Header)
            If TypeOf element Is PanoramaItem Then Return CStr(CType(element, PanoramaItem).Header)
            If TypeOf element Is ContentControl AndAlso TypeOf CType(element, ContentControl).Content Is String Then Return CStr(CType(element, ContentControl).Content)
            Return Nothing
        End Function

        Private Shared Function Colour(brush As Brush) As String
            Return If(TypeOf brush Is SolidColorBrush, " " & CType(brush, SolidColorBrush).Color.ToString(), "")
        End Function

        Private Shared Function Describe(element As Object) As String
            Dim text As New StringBuilder(element.GetType().Name)
            Dim framework = TryCast(element, FrameworkElement)
            If Not String.IsNullOrEmpty(framework?.Name) Then text.Append(" " & framework.Name)
            Dim label As String = Device.Label(element)
            Select Case True
                Case TypeOf element Is ToggleButton
                    text.Append(If(CType(element, ToggleButton).IsChecked = True, " [x] ", " [ ] ") & label)
                Case TypeOf element Is TextBox
                    text.Append(" = """ & label & """" & If(CType(element, TextBox).IsEnabled, "", " (disabled)"))
                Case label IsNot Nothing
                    text.Append(" """ & label & """")
            End Select
            Select Case True
                Case TypeOf element Is TextBlock
                    Dim block = CType(element, TextBlock)
                    text.Append(Colour(block.Foreground) & If(block.FontWeight.ToString() = "Bold", " bold", ""))
                Case TypeOf element Is HubTile
                    text.Append(": " & CType(element, HubTile).Message & Colour(CType(element, HubTile).Background))
                Case TypeOf element Is Rectangle
                    text.Append(Colour(CType(element, Rectangle).Fill) & " left " & framework.Margin.Left)
                Case TypeOf element Is Panel AndAlso CType(element, Panel).Background IsNot Nothing
                    text.Append(Colour(CType(element, Panel).Background) & " left " & framework.Margin.Left)
                Case TypeOf element Is ProgressBar AndAlso CType(element, ProgressBar).IsIndeterminate
                    text.Append(" (busy)")
                Case TypeOf element Is Panorama
                    text.Append(" showing item " & (CType(element, Panorama).SelectedIndex + 1))
            End Select
            Dim list = TryCast(framework?.Parent, ListBox)
            Return If(list IsNot Nothing AndAlso list.SelectedItem Is element, "* ", "") & text.ToString()
        End Function

        ''' <summary>The phone's screen as text: the page's numbered elements, the app bar, an open menu, the start tiles.</summary>
        Public Shared Function Screen() As String
            Dim text As New StringBuilder()
            If Closed Then
                text.AppendLine("(the app is closed)")
            ElseIf InBackground Then
                text.AppendLine("(the app is in the background; back returns to it)")
            ElseIf Frame?.Content IsNot Nothing Then
                text.AppendLine("== " & Frame.Content.GetType().Name)
                Dim number As Integer = 0
                For Each pair In Elements()
                    number += 1
                    text.AppendLine(New String(" "c, pair.Value * 2) & number & " " & Describe(pair.Key))
                Next
                Dim bar = CType(Frame.Content, PhoneApplicationPage).ApplicationBar
                If bar IsNot Nothing Then
                    text.AppendLine("app bar: " & String.Join("  ", bar.Buttons.Cast(Of ApplicationBarMenuItem).Select(Function(b, i) "[" & (i + 1) & "] " & b.Text)) &
                                    " | menu: " & String.Join("  ", bar.MenuItems.Cast(Of ApplicationBarMenuItem).Select(Function(b, i) "[" & (i + 1) & "] " & b.Text)))
                End If
                If OpenMenu IsNot Nothing Then text.AppendLine("context menu: " & String.Join(" | ", OpenMenu.Items.OfType(Of MenuItem).Select(Function(m) CStr(m.Header))))
            End If
            text.Append("start tiles: " & String.Join("  ", Tiles.Select(Function(t, i) "[" & (i + 1) & "] " & t.Title & " " & t.NavigationUri.OriginalString & If(t.Count > 0, " (" & t.Count & ")", ""))))
            Return text.ToString()
        End Function

        Private Shared ReadOnly Property TilesFile As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "StandInPhoneStartScreen.txt")
            End Get
        End Property

        ''' <summary>The app's own tile first, then the pinned ones kept from earlier runs, a line each.</summary>
        Private Shared Sub LoadTiles(appTitle As String)
            Tiles = New List(Of ShellTile) From {New ShellTile With {.NavigationUri = New Uri("/", UriKind.Relative), .Title = appTitle}}
            If Not File.Exists(TilesFile) Then Return
            For Each line In File.ReadAllLines(TilesFile)
                Dim parts As String() = line.Split(ControlChars.Tab)
                Tiles.Add(New ShellTile With {.NavigationUri = New Uri(parts(0), UriKind.Relative), .Title = parts(1), .Count = CInt(parts(2))})
            Next
        End Sub

        Friend Shared Sub SaveTiles()
            Directory.CreateDirectory(Path.GetDirectoryName(TilesFile))
            File.WriteAllLines(TilesFile, Tiles.Skip(1).Select(Function(t) t.NavigationUri.OriginalString & ControlChars.Tab & t.Title & ControlChars.Tab & t.Count))
        End Sub

        ''' <summary>Posts work to the UI thread and counts the requests still running.</summary>
        Private Class UiContext
            Inherits SynchronizationContext
            Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
                Work.Add(Sub() d(state))
            End Sub
            Public Overrides Sub OperationStarted()
                Interlocked.Increment(Pending)
            End Sub
            Public Overrides Sub OperationCompleted()
                Interlocked.Decrement(Pending)
            End Sub
        End Class
    End Class

End Namespace
