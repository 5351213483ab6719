' Stand-in for the phone's XAML reader: creates the elements of an embedded .xaml file, sets their
' plain attributes, wires event attributes to the component's handlers by name and records x:Name
' for FindName. Markup extensions ({StaticResource ...}) and attached properties are skipped.
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace System.Windows

    Friend Module XamlLoader
        Private ReadOnly XamlNamespace As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Private ReadOnly DefaultNamespaces As String() = {"System.Windows.Controls", "System.Windows"}

        Public Sub Load(component As Object, location As String)
            ' "/BingFlashCardVB;component/MainPage.xaml" is the resource "BingFlashCardVB.MainPage.xaml".
            Dim parts As String() = location.TrimStart("/"c).Split(";"c)
            Dim assembly As Assembly = component.GetType().Assembly
            Dim resource As String = parts(0) & "." & parts(1).Substring("component/".Length).Replace("/", ".")
            Dim names As New Dictionary(Of String, Object)
            Using stream As Stream = assembly.GetManifestResourceStream(resource)
                Apply(component, XDocument.Load(stream).Root, component, names)
            End Using
            CType(component, FrameworkElement).NameScope = names
        End Sub

        Private Function Create(element As XElement) As Object
            Dim ns As String = element.Name.NamespaceName
            Dim candidates As IEnumerable(Of String) = If(ns.StartsWith("clr-namespace:"), {ns.Substring(14).Split(";"c)(0)}, DefaultNamespaces)
            For Each candidate In candidates
                ' Only types in this stub's own assembly are found, under the clr-namespace or the
                ' two default namespaces. An unknown element gives Nothing and is dropped together
                ' with all its children, where the phone's parser raises an error.
                Dim type As Type = GetType(XamlLoader).Assembly.GetType(candidate & "." & element.Name.LocalName)
                If type IsNot Nothing Then Return Activator.CreateInstance(type)
            Next
            Return Nothing
        End Function

        Private Sub Apply(target As Object, element As XElement, component As Object, names As Dictionary(Of String, Object))
            Dim type As Type = target.GetType()
            For Each attribute In element.Attributes()
                If attribute.IsNamespaceDeclaration OrElse attribute.Value.StartsWith("{") Then Continue For
                If attribute.Name = XamlNamespace + "Name" Then
                    names(attribute.Value) = target
                    type.GetProperty("Name")?.SetValue(target, attribute.Value)
                    Continue For
                End If
                If attribute.Name.Namespace <> XNamespace.None OrElse attribute.Name.LocalName.Contains(".") Then Continue For
                Dim [event] As EventInfo = type.GetEvent(attribute.Name.LocalName)
                If [event] IsNot Nothing Then
                    Dim handler As MethodInfo = component.GetType().GetMethod(attribute.Value, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    [event].AddEventHandler(target, [Delegate].CreateDelegate([event].EventHandlerType, component, handler))
                    Continue For
                End If
                Dim [property] As PropertyInfo = type.GetProperty(attribute.Name.LocalName)
                ' An attribute naming no writable property is passed over silently; the phone's
                ' parser rejects it.
                If [property] Is Nothing OrElse Not [property].CanWrite Then Continue For
                Dim value As Object = Convert(attribute.Value, [property].PropertyType)
                If value IsNot Nothing Then [property].SetValue(target, value)
            Next
            For Each child In element.Elements()
                Dim dot As Integer = child.Name.LocalName.IndexOf("."c)
                If dot >= 0 Then
                    ' A property element, such as <phone:PhoneApplicationPage.ApplicationBar>.
                    Dim [property] As PropertyInfo = type.GetProperty(child.Name.LocalName.Substring(dot + 1))
                    If [property] Is Nothing Then Continue For
                    For Each grandchild In child.Elements()
                        AddContent(target, [property], Load(grandchild, component, names))
                    Next
                Else
                    Dim content As PropertyInfo = Nothing
                    For Each candidate In {"Children", "Items", "Buttons", "Content"}
                        content = If(content, type.GetProperty(candidate))
                    Next
                    AddContent(target, content, Load(child, component, names))
                End If
            Next
        End Sub

        Private Function Load(element As XElement, component As Object, names As Dictionary(Of String, Object)) As Object
            Dim created As Object = Create(element)
            If created IsNot Nothing Then Apply(created, element, component, names)
            Return created
        End Function

        Private Sub AddContent(target As Object, [property] As PropertyInfo, value As Object)
            If value Is Nothing Then Return
            Dim list = TryCast([property].GetValue(target), IList)
            If list IsNot Nothing Then list.Add(value) Else [property].SetValue(target, value)
        End Sub

        Private Function Convert(text As String, type As Type) As Object
            type = If(Nullable.GetUnderlyingType(type), type)
            If type Is GetType(String) OrElse type Is GetType(Object) Then Return text
            If type.IsEnum Then Return [Enum].Parse(type, text)
            If type Is GetType(Uri) Then Return New Uri(text, UriKind.RelativeOrAbsolute)
            If GetType(IConvertible).IsAssignableFrom(type) Then Return System.Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)
            ' Types that are not IConvertible, such as Thickness or brushes, get Nothing. So
            ' Margin="12,0,0,0" or a Foreground colour leaves the property at its default, where
            ' the phone applies type converters.
            Return Nothing
        End Function
    End Module

End Namespace
