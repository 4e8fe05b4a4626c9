' Stand-in for the phone's System.Windows (Silverlight for Windows Phone): the elements, events and
' values the app calls, kept as plain objects that the stand-in phone shows as text.
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Namespace System.Windows

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double
        Public Sub New(uniformLength As Double)
            Me.New(uniformLength, uniformLength, uniformLength, uniformLength)
        End Sub
        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
    End Structure

    Public Enum TextWrapping
        NoWrap
        Wrap
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum

    Public Structure FontWeight
        Friend Name As String
        Public Overrides Function ToString() As String
            Return If(Name, "Normal")
        End Function
    End Structure

    Public NotInheritable Class FontWeights
        Public Shared ReadOnly Property Normal As New FontWeight With {.Name = "Normal"}
        Public Shared ReadOnly Property Bold As New FontWeight With {.Name = "Bold"}
    End Class

    ''' <summary>Anything that can stand on a page: it knows its parent and takes taps and holds.</summary>
    Public Class UIElement
        Friend Parent As Object
        Public Event Tap As EventHandler(Of GestureEventArgs)
        Public Event Hold As EventHandler(Of GestureEventArgs)
        Friend Sub RaiseTap(e As GestureEventArgs)
            RaiseEvent Tap(Me, e)
        End Sub
        Friend Sub RaiseHold(e As GestureEventArgs)
            RaiseEvent Hold(Me, e)
        End Sub
        ''' <summary>The elements inside this one, in the order the screen shows them.</summary>
        Friend Overridable Function Inside() As IEnumerable(Of Object)
            Return New Object() {}
        End Function
        Friend Shared Sub Adopt(child As Object, parent As Object)
            If TypeOf child Is UIElement Then CType(child, UIElement).Parent = parent
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Friend ReadOnly Names As New Dictionary(Of String, Object)
        Public Property Name As String
        Public Property Margin As Thickness
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property MaxHeight As Double = Double.PositiveInfinity
        Public Property VerticalAlignment As VerticalAlignment = VerticalAlignment.Stretch
        Public Event Loaded As RoutedEventHandler
        Friend Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub
        ''' <summary>Looks the name up in the page (or the top element) this element stands in.</summary>
        Public Function FindName(name As String) As Object
            Dim top As FrameworkElement = Me
            While TypeOf top.Parent Is FrameworkElement
                top = CType(top.Parent, FrameworkElement)
            End While
            Dim found As Object = Nothing
            top.Names.TryGetValue(name, found)
            Return found
        End Function
    End Class

    Public Class ResourceDictionary
        Inherits Dictionary(Of Object, Object)
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Sub New(ex As Exception, handled As Boolean)
            ExceptionObject = ex : Me.Handled = handled
        End Sub
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public Class Application
        Public Shared Property Current As Application
        Public Property Resources As New ResourceDictionary
        Public Property RootVisual As UIElement
        Public ReadOnly Property Host As New Interop.SilverlightHost
        Public ReadOnly Property ApplicationLifetimeObjects As New List(Of Object)
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Public Sub New()
            Current = Me
            ' The phone's theme supplies its accent colour to every app.
            Resources("PhoneAccentBrush") = New Media.SolidColorBrush(Media.Color.FromArgb(255, 27, 161, 226))
        End Sub

        ''' <summary>Reads the page's XAML, shipped in the app's assembly, into the component.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Xaml.Load(component, resourceLocator)
        End Sub

        ''' <summary>True when the app's handler marked the error handled.</summary>
        Friend Function RaiseUnhandled(ex As Exception) As Boolean
            Dim e As New ApplicationUnhandledExceptionEventArgs(ex, False)
            RaiseEvent UnhandledException(Me, e)
            Return e.Handled
        End Function
    End Class

    Public Enum MessageBoxButton
        OK
        OKCancel
    End Enum

    Public Enum MessageBoxResult
        None = 0
        OK = 1
        Cancel = 2
    End Enum

    Public NotInheritable Class MessageBox
        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Return Show(messageBoxText, "", MessageBoxButton.OK)
        End Function
        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Return StandInPhone.Device.ShowMessage(messageBoxText, caption, button)
        End Function
    End Class

End Namespace

Namespace System.Windows.Interop
    Public Class SilverlightHost
        Public ReadOnly Property Settings As New Settings
    End Class
    Public Class Settings
        Public Property EnableFrameRateCounter As Boolean
    End Class
End Namespace

Namespace System.Windows.Input
    Public Class GestureEventArgs
        Inherits RoutedEventArgs
        Public Property Handled As Boolean
    End Class
End Namespace

Namespace System.Windows.Navigation
    Public Class NavigationEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub NavigatedEventHandler(sender As Object, e As NavigationEventArgs)

    Public Class NavigationFailedEventArgs
        Inherits EventArgs
        Public Sub New(ex As Exception)
            Exception = ex
        End Sub
        Public ReadOnly Property Exception As Exception
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub NavigationFailedEventHandler(sender As Object, e As NavigationFailedEventArgs)

    ''' <summary>A page's way to its frame.</summary>
    Public Class NavigationService
        Private ReadOnly Frame As Microsoft.Phone.Controls.PhoneApplicationFrame
        Friend Sub New(frame As Microsoft.Phone.Controls.PhoneApplicationFrame)
            Me.Frame = frame
        End Sub
        Public Function Navigate(source As Uri) As Boolean
            Return Frame.Navigate(source)
        End Function
        Public Sub GoBack()
            Frame.GoBack()
        End Sub
    End Class
End Namespace

Namespace System.Windows.Threading
    ''' <summary>Ticks on the phone's one UI thread while it runs.</summary>
    Public Class DispatcherTimer
        Private Clock As Global.System.Threading.Timer
        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler
        Public Sub Start()
            If Clock IsNot Nothing Then Return
            StandInPhone.Device.TimerStarted()
            ' A threading timer with a period of zero fires once only. So with Interval left at
            ' zero this timer ticks a single time, where the phone's DispatcherTimer keeps
            ' ticking.
            Clock = New Global.System.Threading.Timer(Sub() StandInPhone.Device.Post(AddressOf OnTick), Nothing, Interval, Interval)
        End Sub
        Public Sub [Stop]()
            If Clock Is Nothing Then Return
            Clock.Dispose()
            Clock = Nothing
            StandInPhone.Device.TimerStopped()
        End Sub
        Private Sub OnTick()
            If Clock IsNot Nothing Then RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
