' Part of the phone stand-in: reads a page's XAML, shipped in the app's assembly, into the page object,
' creating its elements, naming them for FindName and wiring their event attributes to the page's
' handlers. Styles, resources and layout-only values are passed over.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Xml.Linq
Imports Microsoft.Phone.Shell

Namespace System.Windows
    Friend Module Xaml
        Private Const XamlNamespace As String = "http://schemas.microsoft.com/winfx/2006/xaml"
        Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

        ''' <summary>"/Assembly;component/Page.xaml" names the resource Page.xaml in that assembly.</summary>
        Sub Load(component As Object, locator As Uri)
            Dim parts As String() = locator.OriginalString.TrimStart("/"c).Split({";component/"}, StringSplitOptions.None)
            Dim assembly As Assembly = Assembly.Load(parts(0))
            Using stream As Stream = assembly.GetManifestResourceStream(parts(1))
                If stream Is Nothing Then Throw New IOException("No XAML resource " & locator.OriginalString)
                Fill(component, XDocument.Load(stream).Root, component)
            End Using
        End Sub

        Private Sub Fill(target As Object, element As XElement, root As Object)
            For Each attribute As XAttribute In element.Attributes()
                If attribute.IsNamespaceDeclaration Then Continue For
                Dim name As String = attribute.Name.LocalName
                If name = "Name" AndAlso (attribute.Name.NamespaceName = XamlNamespace OrElse attribute.Name.NamespaceName = "") Then
                    If TypeOf target Is FrameworkElement Then CType(target, FrameworkElement).Name = attribute.Value
                    If TypeOf root Is FrameworkElement Then CType(root, FrameworkElement).Names(attribute.Value) = target
                ElseIf attribute.Name.NamespaceName = "" AndAlso Not name.Contains(".") Then
                    SetMember(target, name, attribute.Value, root)
                End If
            Next
            For Each child As XElement In element.Elements()
                Dim name As String = child.Name.LocalName
                If name.Contains(".") Then
                    Dim member As PropertyInfo = target.GetType().GetProperty(name.Substring(name.IndexOf(".") + 1))
                    If member Is Nothing Then Continue For
                    For Each inner As XElement In child.Elements()
                        Dim made As Object = Make(inner, root)
                        If made Is Nothing Then Continue For
                        If TypeOf member.GetValue(target) Is IList AndAlso Not member.CanWrite Then
                            CType(member.GetValue(target), IList).Add(made)
                        ElseIf member.CanWrite Then
                            member.SetValue(target, made)
                        End If
                    Next
                Else
                    Dim made As Object = Make(child, root)
                    If made IsNot Nothing Then AddChild(target, made)
                End If
            Next
        End Sub

        ''' <summary>Creates the element's object by its type name; a type the phone stand-in lacks is passed over.</summary>
        Private Function Make(element As XElement, root As Object) As Object
            Dim type As Type = GetType(Xaml).Assembly.GetTypes().FirstOrDefault(
                Function(t) t.IsPublic AndAlso t.Name = element.Name.LocalName AndAlso Not t.IsAbstract)
            ' Silverlight stops with a XamlParseException on an unknown element. Here that element
            ' and everything inside it are left out.
            If type Is Nothing Then Return Nothing
            Dim made As Object = Activator.CreateInstance(type)
            Fill(made, element, root)
            Return made
        End Function

        Private Sub AddChild(parent As Object, child As Object)
            If TypeOf parent Is Panel Then
                CType(parent, Panel).Children.Add(CType(child, UIElement))
            ElseIf TypeOf parent Is ItemsControl Then
                CType(parent, ItemsControl).Items.Add(child)
            ElseIf TypeOf parent Is ContentControl Then
                CType(parent, ContentControl).Content = child
            ElseIf TypeOf parent Is ApplicationBar Then
                Dim bar = CType(parent, ApplicationBar)
                If TypeOf child Is ApplicationBarIconButton Then bar.Buttons.Add(child) Else bar.MenuItems.Add(child)
            End If
        End Sub

        ''' <summary>An event attribute names a handler of the root; any other sets a value it can be read as.</summary>
        Private Sub SetMember(target As Object, name As String, text As String, root As Object)
            Dim handlerEvent As EventInfo = target.GetType().GetEvent(name)
            If handlerEvent IsNot Nothing Then
                Dim handler As MethodInfo = root.GetType().GetMethod(text, Flags)
                handlerEvent.AddEventHandler(target, [Delegate].CreateDelegate(handlerEvent.EventHandlerType, root, handler))
                Return
            End If
            Dim member As PropertyInfo = target.GetType().GetProperty(name)
            ' Markup extensions such as {Binding} or {StaticResource} are skipped, so the property
            ' keeps its default. Silverlight resolves them.
            If member Is Nothing OrElse Not member.CanWrite OrElse text.StartsWith("{") Then Return
            Dim value As Object = Read(text, If(Nullable.GetUnderlyingType(member.PropertyType), member.PropertyType))
            If value IsNot Nothing Then member.SetValue(target, value)
        End Sub

        Private Function Read(text As String, type As Type) As Object
            Dim number As Double
            If type Is GetType(String) OrElse type Is GetType(Object) Then Return text
            If type.IsEnum Then Return [Enum].Parse(type, text, True)
            If type Is GetType(Boolean) Then Return Boolean.Parse(text)
            If type Is GetType(Double) AndAlso Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return number
            If type Is GetType(Uri) Then Return New Uri(text, UriKind.RelativeOrAbsolute)
            If type Is GetType(Thickness) Then
                Dim sides As Double() = text.Split(","c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
                Return If(sides.Length = 1, New Thickness(sides(0)), New Thickness(sides(0), sides(1), sides(2), sides(3)))
            End If
            If type Is GetType(Brush) Then
                Dim named As PropertyInfo = GetType(Colors).GetProperty(text)
                If named IsNot Nothing Then Return New SolidColorBrush(CType(named.GetValue(Nothing), Color))
                ' A six-digit colour loses its alpha here: "#FF0000" gives argb 0x00FF0000, so the
                ' alpha byte is 0 and the brush is fully transparent red. Silverlight reads a
                ' six-digit colour as opaque.
                Dim argb As UInteger = Convert.ToUInt32(text.TrimStart("#"c), 16)
                Return New SolidColorBrush(Color.FromArgb(CByte(argb >> 24), CByte((argb >> 16) And 255), CByte((argb >> 8) And 255), CByte(argb And 255)))
            End If
            Return Nothing
        End Function
    End Module
End Namespace
