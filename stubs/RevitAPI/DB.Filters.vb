' Stands in for Revit's API (Autodesk.Revit.DB): element filters and FilteredElementCollector.
Namespace Autodesk.Revit.DB

    Public MustInherit Class ElementFilter
        Public MustOverride Function PassesFilter(element As Element) As Boolean
        Public Function PassesFilter(document As Document, elementId As ElementId) As Boolean
            Dim e = document.GetElement(elementId)
            Return e IsNot Nothing AndAlso PassesFilter(e)
        End Function
    End Class

    Public Class ElementIsElementTypeFilter
        Inherits ElementFilter
        Public Sub New()
        End Sub
        Public Overrides Function PassesFilter(element As Element) As Boolean
            Return TypeOf element Is ElementType
        End Function
    End Class

    Public Class ElementCategoryFilter
        Inherits ElementFilter
        Private vCategory As BuiltInCategory
        Public Sub New(category As BuiltInCategory)
            vCategory = category
        End Sub
        Public Overrides Function PassesFilter(element As Element) As Boolean
            Return element.Category IsNot Nothing AndAlso element.Category.BuiltInCategory = vCategory
        End Function
    End Class

    Public Class ElementClassFilter
        Inherits ElementFilter
        Private vType As Type
        Public Sub New(type As Type)
            vType = type
        End Sub
        Public Overrides Function PassesFilter(element As Element) As Boolean
            ' Any Type is accepted here and matched with IsInstanceOfType, including subclasses.
            ' Revit's ElementClassFilter throws for the few API-only Element subclasses that have
            ' no native class, such as Room.
            Return vType.IsInstanceOfType(element)
        End Function
    End Class

    Public Class LogicalOrFilter
        Inherits ElementFilter
        Private vFilters As List(Of ElementFilter)
        Public Sub New(filter1 As ElementFilter, filter2 As ElementFilter)
            vFilters = New List(Of ElementFilter) From {filter1, filter2}
        End Sub
        Public Overrides Function PassesFilter(element As Element) As Boolean
            Return vFilters.Any(Function(f) f.PassesFilter(element))
        End Function
    End Class

    ''' The filters narrow the collector in place (as in Revit); UnionWith widens it with another
    ''' collector's elements. As in Revit, reading needs at least one filter applied.
    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private vDocument As Document
        Private vTest As Func(Of Element, Boolean)

        Public Sub New(document As Document)
            vDocument = document
        End Sub

        Private Function Narrow(test As Func(Of Element, Boolean)) As FilteredElementCollector
            Dim prev = vTest
            vTest = If(prev Is Nothing, test, Function(e) prev(e) AndAlso test(e))
            Return Me
        End Function

        Public Function WherePasses(filter As ElementFilter) As FilteredElementCollector
            Return Narrow(AddressOf filter.PassesFilter)
        End Function
        Public Function OfClass(type As Type) As FilteredElementCollector
            Return WherePasses(New ElementClassFilter(type))
        End Function
        Public Function UnionWith(other As FilteredElementCollector) As FilteredElementCollector
            Dim a = Test(), b = other.Test()
            vTest = Function(e) a(e) OrElse b(e)
            Return Me
        End Function

        Private Function Test() As Func(Of Element, Boolean)
            If vTest Is Nothing Then Throw New InvalidOperationException("The collector does not have a filter applied.")
            Return vTest
        End Function

        Public Function ToElements() As IList(Of Element)
            Dim t = Test()
            Return vDocument.Elements.Where(t).ToList()
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return ToElements().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
