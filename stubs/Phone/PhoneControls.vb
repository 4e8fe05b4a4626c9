' Stand-in for Microsoft.Phone (Controls, Shell, Tasks) and the phone toolkit's HubTile, ContextMenu,
' MenuItem and ToggleSwitch: pages, the frame that navigates them, the app bar, the start screen's
' tiles, the app's lifetime events and the browser task, as far as the app calls them.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports Microsoft.Phone.Shell

Namespace Microsoft.Phone.Controls

    Public Class PhoneApplicationPage
        Inherits ContentControl
        Public Property ApplicationBar As IApplicationBar
        Public Property NavigationService As NavigationService
    End Class

    ''' <summary>Shows one page at a time; Navigate makes the page named by the address and keeps a back stack.</summary>
    Public Class PhoneApplicationFrame
        Inherits ContentControl
        Friend ReadOnly BackStack As New Stack(Of PhoneApplicationPage)
        Public Event Navigated As NavigatedEventHandler
        Public Event NavigationFailed As NavigationFailedEventHandler

        Public Sub New()
            StandInPhone.Device.Frame = Me
        End Sub

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return BackStack.Count > 0
            End Get
        End Property

        ''' <summary>As on the phone, the page changes once the current handler has returned.</summary>
        Public Function Navigate(source As Uri) As Boolean
            StandInPhone.Device.Post(Sub() Open(source))
            Return True
        End Function

        Public Sub GoBack()
            StandInPhone.Device.Post(Sub() Show(BackStack.Pop()))
        End Sub

        Private Sub Open(source As Uri)
            ' Unlike the phone, which finds the page by its XAML path and hands the query to it,
            ' this stub drops the query and looks for a page class named after the rest. So
            ' "/Page.xaml?id=3" opens class Page, and the id is lost. A page in a folder, such as
            ' "/Views/Page.xaml", is never found and ends in NavigationFailed.
            Dim pageName As String = source.OriginalString.Split("?"c)(0).TrimStart("/"c).Replace(".xaml", "")
            Dim pageType As Type = Application.Current.GetType().Assembly.GetTypes().FirstOrDefault(
                Function(t) t.Name = pageName AndAlso GetType(PhoneApplicationPage).IsAssignableFrom(t))
            If pageType Is Nothing Then
                Dim failed As New NavigationFailedEventArgs(New InvalidOperationException("No page at " & source.OriginalString))
                RaiseEvent NavigationFailed(Me, failed)
                If Not failed.Handled Then Throw failed.Exception
                Return
            End If
            Dim page As PhoneApplicationPage
            Try
                page = CType(Activator.CreateInstance(pageType), PhoneApplicationPage)
            Catch ex As Reflection.TargetInvocationException
                Throw ex.InnerException
            End Try
            If TypeOf Content Is PhoneApplicationPage Then BackStack.Push(CType(Content, PhoneApplicationPage))
            Show(page)
        End Sub

        Private Sub Show(page As PhoneApplicationPage)
            page.NavigationService = New NavigationService(Me)
            Content = page
            ' The phone passes the new page, its address and the navigation mode in these
            ' arguments and calls the page's OnNavigatedTo. Here the arguments are empty, and the
            ' page learns of the change only through Loaded.
            RaiseEvent Navigated(Me, New NavigationEventArgs())
            page.RaiseLoaded()
        End Sub
    End Class

    Public Class Panorama
        Inherits ItemsControl
        Private Index As Integer
        Public Event SelectionChanged As SelectionChangedEventHandler
        Public ReadOnly Property SelectedIndex As Integer
            Get
                Return Index
            End Get
        End Property
        ''' <summary>A swipe shows the next item, and after the last the first again.</summary>
        Friend Sub Swipe()
            Index = (Index + 1) Mod Items.Count
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
        End Sub
    End Class

    Public Class PanoramaItem
        Inherits ContentControl
        Public Property Header As Object
    End Class

    Public Class HubTile
        Inherits Control
        Public Property Title As String
        Public Property Message As String
        Public Property Source As ImageSource
    End Class

    Public Class ToggleSwitch
        Inherits Primitives.ToggleButton
        Public Property Header As Object
    End Class

    Public Class ContextMenu
        Inherits ItemsControl
        Public Property IsZoomEnabled As Boolean = True
    End Class

    Public Class MenuItem
        Inherits ItemsControl
        Public Property Header As Object
        Public Event Click As RoutedEventHandler
        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public NotInheritable Class ContextMenuService
        Private Shared ReadOnly Menus As New ConditionalWeakTable(Of Object, ContextMenu)
        Public Shared Sub SetContextMenu(element As Object, value As ContextMenu)
            Menus.AddOrUpdate(element, value)
        End Sub
        Public Shared Function GetContextMenu(element As Object) As ContextMenu
            Dim menu As ContextMenu = Nothing
            Menus.TryGetValue(element, menu)
            Return menu
        End Function
    End Class

End Namespace

Namespace Microsoft.Phone.Shell

    Public Interface IApplicationBar
        ReadOnly Property Buttons As IList
        ReadOnly Property MenuItems As IList
    End Interface

    Public Class ApplicationBar
        Implements IApplicationBar
        Public ReadOnly Property Buttons As IList = New List(Of Object) Implements IApplicationBar.Buttons
        Public ReadOnly Property MenuItems As IList = New List(Of Object) Implements IApplicationBar.MenuItems
    End Class

    Public Class ApplicationBarMenuItem
        Public Property Text As String
        Public Event Click As EventHandler
        Friend Sub RaiseClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ApplicationBarIconButton
        Inherits ApplicationBarMenuItem
        Public Sub New()
        End Sub
        Public Sub New(iconUri As Uri)
            Me.IconUri = iconUri
        End Sub
        Public Property IconUri As Uri
    End Class

    Public Class ShellTileData
        Public Property Title As String
    End Class

    Public Class StandardTileData
        Inherits ShellTileData
        Public Property BackgroundImage As Uri
        Public Property Count As Integer?
        Public Property BackTitle As String
        Public Property BackContent As String
        Public Property BackBackgroundImage As Uri
    End Class

    ''' <summary>A tile on the start screen: the app's own first, then those it pinned, kept across runs.</summary>
    Public Class ShellTile
        Public Property NavigationUri As Uri
        Friend Title As String
        Friend Count As Integer

        Public Shared ReadOnly Property ActiveTiles As IEnumerable(Of ShellTile)
            Get
                Return StandInPhone.Device.Tiles.ToList()
            End Get
        End Property

        ''' <summary>Pins the tile; the phone then shows its start screen, sending the app to the background.</summary>
        Public Shared Sub Create(navigationUri As Uri, initialData As ShellTileData)
            Dim tile As New ShellTile With {.NavigationUri = navigationUri}
            ' The phone refuses to pin a second tile with a NavigationUri that is already pinned
            ' and throws InvalidOperationException. This stub adds the duplicate.
            StandInPhone.Device.Tiles.Add(tile)
            tile.Update(initialData)
            StandInPhone.Device.GoToBackground("start screen: tile pinned for " & navigationUri.OriginalString)
        End Sub

        ''' <summary>
        ''' Only the title and count are kept. The background images and back-side title and content
        ''' of StandardTileData are dropped here, though the phone shows them on the tile.
        ''' </summary>
        Public Sub Update(data As ShellTileData)
            If data.Title IsNot Nothing Then Title = data.Title
            Dim standard = TryCast(data, StandardTileData)
            If standard IsNot Nothing AndAlso standard.Count.HasValue Then Count = standard.Count.Value
            StandInPhone.Device.SaveTiles()
        End Sub

        Public Sub Delete()
            StandInPhone.Device.Tiles.Remove(Me)
            StandInPhone.Device.SaveTiles()
        End Sub
    End Class

    Public Enum IdleDetectionMode
        Enabled
        Disabled
    End Enum

    Public Class LaunchingEventArgs
        Inherits EventArgs
    End Class

    Public Class ActivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class DeactivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class ClosingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Raises the app's lifetime events; App.xaml names it and its handlers.</summary>
    Public Class PhoneApplicationService
        Public Shared Property Current As PhoneApplicationService
        Public Property UserIdleDetectionMode As IdleDetectionMode
        Public Event Launching As EventHandler(Of LaunchingEventArgs)
        Public Event Activated As EventHandler(Of ActivatedEventArgs)
        Public Event Deactivated As EventHandler(Of DeactivatedEventArgs)
        Public Event Closing As EventHandler(Of ClosingEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        Friend Sub RaiseLaunching()
            RaiseEvent Launching(Me, New LaunchingEventArgs())
        End Sub
        Friend Sub RaiseActivated()
            RaiseEvent Activated(Me, New ActivatedEventArgs())
        End Sub
        Friend Sub RaiseDeactivated()
            RaiseEvent Deactivated(Me, New DeactivatedEventArgs())
        End Sub
        Friend Sub RaiseClosing()
            RaiseEvent Closing(Me, New ClosingEventArgs())
        End Sub
    End Class

End Namespace

Namespace Microsoft.Phone.Tasks
    ''' <summary>Opens the address in the phone's browser, which sends the app to the background.</summary>
    Public Class WebBrowserTask
        Public Property Uri As Uri
        Public Sub Show()
            StandInPhone.Device.GoToBackground("browser opens " & Uri.AbsoluteUri)
        End Sub
    End Class
End Namespace
