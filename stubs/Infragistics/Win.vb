' Stand-in for the Infragistics WinForms controls: the shared Infragistics.Win types
' (UIElement, ValueList) that the grid, toolbars and docking files build on.
Namespace Infragistics.Win

    ' A rectangle of a control's surface that can tell which element lies under a point.
    Public Class UIElement
        Public ReadOnly Property Rect As Rectangle

        Public Sub New(ByVal Rect As Rectangle)
            Me.Rect = Rect
        End Sub

        ' The innermost element at the point, or Nothing when the point lies outside.
        Public Overridable Function ElementFromPoint(ByVal Point As Point) As UIElement
            If Rect.Contains(Point) Then Return Me
            Return Nothing
        End Function
    End Class

    ' A named list of values that a grid column offers as a pick list.
    Public Class ValueList
        Public ReadOnly Property Key As String
        Public ReadOnly Property ValueListItems As New ValueListItemsCollection

        Public Sub New(ByVal Key As String)
            Me.Key = Key
        End Sub
    End Class

    Public Class ValueListItemsCollection
        Inherits Collection(Of String)
    End Class

    Public Class ValueListsCollection
        Inherits KeyedCollection(Of String, ValueList)

        Public Overloads Function Add(ByVal Key As String) As ValueList
            Dim List As New ValueList(Key)
            Add(List)
            Return List
        End Function

        Protected Overrides Function GetKeyForItem(ByVal Item As ValueList) As String
            Return Item.Key
        End Function
    End Class

    ' Helpers for the layout files that the components save and load.
    Friend Module LayoutXml
        ' Appends an element with the given attribute name/value pairs (values in invariant culture).
        Friend Function AddElement(ByVal Parent As XmlNode, ByVal Name As String, ByVal ParamArray NamesAndValues() As Object) As XmlElement
            Dim Doc As XmlDocument = If(TypeOf Parent Is XmlDocument, DirectCast(Parent, XmlDocument), Parent.OwnerDocument)
            Dim Element As XmlElement = Doc.CreateElement(Name)
            For i As Integer = 0 To NamesAndValues.Length - 2 Step 2
                Element.SetAttribute(CStr(NamesAndValues(i)), Convert.ToString(NamesAndValues(i + 1), Globalization.CultureInfo.InvariantCulture))
            Next
            Parent.AppendChild(Element)
            Return Element
        End Function

        Friend Function IntAttribute(ByVal Element As XmlElement, ByVal Name As String) As Integer
            Return Integer.Parse(Element.GetAttribute(Name), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module

End Namespace
