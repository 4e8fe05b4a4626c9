' Stand-in for the phone's System.Windows.Controls, Media and Shapes: the controls and brushes the app
' builds its pages from, holding their values and raising their events, with no drawing.
Imports System.Collections.ObjectModel
Imports System.Windows.Media

Namespace System.Windows.Controls

    Public Enum Orientation
        Vertical
        Horizontal
    End Enum

    ''' <summary>A list of elements that makes each one a child of its owner.</summary>
    Public Class UIElementCollection
        Inherits Collection(Of UIElement)
        Private ReadOnly Owner As Object
        Friend Sub New(owner As Object)
            Me.Owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As UIElement)
            UIElement.Adopt(item, Owner)
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class ItemCollection
        Inherits Collection(Of Object)
        Private ReadOnly Owner As ItemsControl
        Friend Sub New(owner As ItemsControl)
            Me.Owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            UIElement.Adopt(item, Owner)
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Owner.ItemsCleared()
        End Sub
    End Class

    Public MustInherit Class Panel
        Inherits FrameworkElement
        Public Sub New()
            Children = New UIElementCollection(Me)
        End Sub
        Public ReadOnly Property Children As UIElementCollection
        Public Property Background As Brush
        Friend Overrides Function Inside() As IEnumerable(Of Object)
            Return Children
        End Function
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = ""
        Public Property FontSize As Double
        Public Property FontWeight As FontWeight
        Public Property Foreground As Brush
        Public Property TextWrapping As TextWrapping
    End Class

    Public Class Control
        Inherits FrameworkElement
        Public Property Foreground As Brush
        Public Property Background As Brush
        Public Property BorderBrush As Brush
        Public Property BorderThickness As Thickness
        Public Property Padding As Thickness
        Public Property FontSize As Double
        Public Property IsEnabled As Boolean = True
        Public Event GotFocus As RoutedEventHandler
        Friend Sub RaiseGotFocus()
            RaiseEvent GotFocus(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class ContentControl
        Inherits Control
        Private Shown As Object
        Public Property Content As Object
            Get
                Return Shown
            End Get
            Set(value As Object)
                Shown = value
                UIElement.Adopt(value, Me)
            End Set
        End Property
        Friend Overrides Function Inside() As IEnumerable(Of Object)
            Return If(TypeOf Shown Is UIElement, New Object() {Shown}, New Object() {})
        End Function
    End Class

    Public Class ScrollViewer
        Inherits ContentControl
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As RoutedEventHandler
        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class TextBox
        Inherits Control
        Public Property Text As String = ""
        ''' <summary>
        ''' SelectAll does nothing in this stub, so no text becomes selected, unlike Silverlight,
        ''' where it selects the whole text of the box.
        ''' </summary>
        Public Sub SelectAll()
        End Sub
    End Class

    Namespace Primitives
        ''' <summary>Raises Checked or Unchecked whenever IsChecked changes.</summary>
        Public Class ToggleButton
            Inherits ContentControl
            Private State As Boolean? = False
            Public Event Checked As RoutedEventHandler
            Public Event Unchecked As RoutedEventHandler
            Public Property IsChecked As Boolean?
                Get
                    Return State
                End Get
                Set(value As Boolean?)
                    If Nullable.Equals(State, value) Then Return
                    State = value
                    If value = True Then
                        RaiseEvent Checked(Me, New RoutedEventArgs())
                    Else
                        ' Setting IsChecked to Nothing raises Unchecked in this stub, unlike
                        ' Silverlight, where a null state raises Indeterminate instead.
                        RaiseEvent Unchecked(Me, New RoutedEventArgs())
                    End If
                End Set
            End Property
        End Class
    End Namespace

    Public Class CheckBox
        Inherits Primitives.ToggleButton
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property IsIndeterminate As Boolean
    End Class

    Public Class ItemsControl
        Inherits Control
        Public Sub New()
            Items = New ItemCollection(Me)
        End Sub
        Public ReadOnly Property Items As ItemCollection
        Friend Overridable Sub ItemsCleared()
        End Sub
        Friend Overrides Function Inside() As IEnumerable(Of Object)
            Return Items
        End Function
    End Class

    ''' <summary>
    ''' These arguments carry no AddedItems or RemovedItems in this stub, unlike Silverlight, where
    ''' they list the items that left and joined the selection.
    ''' </summary>
    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)

    ''' <summary>A list of items of which one at most is selected; a change raises SelectionChanged.</summary>
    Public Class ListBox
        Inherits ItemsControl
        Private Index As Integer = -1
        Public Event SelectionChanged As SelectionChangedEventHandler
        Public Property SelectedIndex As Integer
            Get
                Return Index
            End Get
            Set(value As Integer)
                If value = Index Then Return
                Index = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
            End Set
        End Property
        Public Property SelectedItem As Object
            Get
                Return If(Index >= 0, Items(Index), Nothing)
            End Get
            Set(value As Object)
                SelectedIndex = Items.IndexOf(value)
            End Set
        End Property
        Friend Overrides Sub ItemsCleared()
            SelectedIndex = -1
        End Sub
    End Class

End Namespace

Namespace System.Windows.Media

    Public Structure Color
        Public A, R, G, B As Byte
        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
        Public Overrides Function ToString() As String
            Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B)
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Black As Color = Color.FromArgb(255, 0, 0, 0)
        Public Shared ReadOnly Property White As Color = Color.FromArgb(255, 255, 255, 255)
        Public Shared ReadOnly Property DarkGray As Color = Color.FromArgb(255, 169, 169, 169)
        Public Shared ReadOnly Property Magenta As Color = Color.FromArgb(255, 255, 0, 255)
        Public Shared ReadOnly Property Purple As Color = Color.FromArgb(255, 128, 0, 128)
        Public Shared ReadOnly Property Orange As Color = Color.FromArgb(255, 255, 165, 0)
        Public Shared ReadOnly Property Transparent As Color = Color.FromArgb(0, 255, 255, 255)
    End Class

    Public MustInherit Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Sub New()
        End Sub
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
    End Class

    Public Class ImageSource
    End Class

    ''' <summary>
    ''' Only None is defined here, unlike Silverlight, whose Stretch also has Fill, Uniform and
    ''' UniformToFill.
    ''' </summary>
    Public Enum Stretch
        None
    End Enum

    Public Class ImageBrush
        Inherits Brush
        Public Property ImageSource As ImageSource
        Public Property Stretch As Stretch
    End Class

    Namespace Imaging
        Public Class BitmapImage
            Inherits ImageSource
            ''' <summary>
            ''' The address is ignored in this stub, so no image is loaded and no UriSource is kept,
            ''' unlike Silverlight, which keeps the address as UriSource and loads the image from
            ''' it.
            ''' </summary>
            Public Sub New(uriSource As Uri)
            End Sub
        End Class
    End Namespace

End Namespace

Namespace System.Windows.Shapes
    Public Class Rectangle
        Inherits FrameworkElement
        Public Property Fill As Brush
    End Class
End Namespace
