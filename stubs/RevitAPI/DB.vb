' Stands in for Revit's API (Autodesk.Revit.DB): element ids, categories, elements, parameters.
' Revit is not here; this is a plain in-memory model of the members the add-in uses.
Imports Autodesk.Revit.DB.ExtensibleStorage

Namespace Autodesk.Revit.DB

    Public Enum BuiltInCategory
        INVALID = -1
        OST_Walls = -2000011
        OST_Windows = -2000014
        OST_Doors = -2000023
        OST_Views = -2000279
        OST_Materials = -2000700
        OST_ProjectInformation = -2003101
        OST_KeynoteTags = -2005008
    End Enum

    Public Enum BuiltInParameter
        KEYNOTE_PARAM = -1002500
        KEY_VALUE = -1002501
    End Enum

    Public Enum StorageType
        [String] = 3
        ElementId = 4
    End Enum

    Public Enum ExternalDBApplicationResult
        Failed = -1
    End Enum

    ''' Base of Revit's Guid-valued enumerations.
    Public Class GuidEnum
        Private vGuid As Guid
        Public Sub New(guid As Guid)
            vGuid = guid
        End Sub
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, GuidEnum)
            Return o IsNot Nothing AndAlso o.GetType() Is Me.GetType() AndAlso o.vGuid = vGuid
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return vGuid.GetHashCode()
        End Function
    End Class

    Public Class ElementId
        Implements IEquatable(Of ElementId)
        Private vValue As Long
        Public Sub New(id As Long)
            vValue = id
        End Sub
        Public Sub New(parameterId As BuiltInParameter)
            vValue = parameterId
        End Sub
        Public Shared ReadOnly Property InvalidElementId As New ElementId(-1L)
        Public ReadOnly Property Value As Long
            Get
                Return vValue
            End Get
        End Property
        Public Overloads Function Equals(other As ElementId) As Boolean Implements IEquatable(Of ElementId).Equals
            Return other IsNot Nothing AndAlso other.vValue = vValue
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, ElementId))
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return vValue.GetHashCode()
        End Function
        Public Shared Operator =(a As ElementId, b As ElementId) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.vValue = b.vValue
        End Operator
        Public Shared Operator <>(a As ElementId, b As ElementId) As Boolean
            Return Not a = b
        End Operator
    End Class

    Public Class Category
        Private Shared ReadOnly vAll As New Dictionary(Of BuiltInCategory, Category)
        Private vBic As BuiltInCategory
        Private vName As String
        Private Sub New(bic As BuiltInCategory)
            vBic = bic
            ' "OST_KeynoteTags" -> "Keynote Tags"
            vName = Text.RegularExpressions.Regex.Replace(bic.ToString().Replace("OST_", ""), "([a-z])([A-Z])", "$1 $2")
        End Sub
        ''' <summary>
        ''' doc is ignored in this stub. One shared Category object per built-in category serves
        ''' every document, and its name comes from the enum name. Revit returns the document's own
        ''' category, with Revit's localized name.
        ''' </summary>
        Public Shared Function GetCategory(doc As Document, categoryId As BuiltInCategory) As Category
            SyncLock vAll
                If Not vAll.ContainsKey(categoryId) Then vAll(categoryId) = New Category(categoryId)
                Return vAll(categoryId)
            End SyncLock
        End Function
        Public ReadOnly Property Name As String
            Get
                Return vName
            End Get
        End Property
        Public ReadOnly Property BuiltInCategory As BuiltInCategory
            Get
                Return vBic
            End Get
        End Property
    End Class

    Public Class Definition
        Private vName As String
        Friend Sub New(name As String)
            vName = name
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return vName
            End Get
        End Property
    End Class

    ''' A named value on an element. Set records the change in the document's open transaction.
    Public Class Parameter
        Private vElement As Element
        Private vDefinition As Definition
        Private vId As ElementId
        Private vValue As Object
        Private vReadOnly As Boolean
        Friend Sub New(element As Element, name As String, id As ElementId, value As Object, isReadOnly As Boolean)
            vElement = element
            vDefinition = New Definition(name)
            vId = id
            vValue = value
            vReadOnly = isReadOnly
        End Sub
        Public ReadOnly Property Definition As Definition
            Get
                Return vDefinition
            End Get
        End Property
        Public ReadOnly Property StorageType As StorageType
            Get
                If TypeOf vValue Is ElementId Then Return StorageType.ElementId
                Return StorageType.String
            End Get
        End Property
        Public Function AsString() As String
            Return TryCast(vValue, String)
        End Function
        Public Function AsElementId() As ElementId
            Return If(TryCast(vValue, ElementId), ElementId.InvalidElementId)
        End Function
        Public Function [Set](value As String) As Boolean
            Return SetValue(value)
        End Function
        ''' <summary>
        ''' Any value is stored, and StorageType follows whatever was stored. So setting a string on
        ''' an ElementId parameter turns it into a String parameter here, while Revit keeps a
        ''' parameter's storage type fixed.
        ''' </summary>
        Private Function SetValue(value As Object) As Boolean
            If vReadOnly Then Throw New InvalidOperationException("The parameter is read-only.")
            vElement.Document.RequireTransaction()
            Dim old = vValue
            vValue = value
            vElement.Document.RecordChange(vElement, vId, Sub() vValue = old)
            Return True
        End Function
    End Class

    Public Class Element
        Private vDocument As Document
        Private vId As ElementId = ElementId.InvalidElementId
        Private vName As String
        Private vCategory As Category
        Private ReadOnly vParameters As New List(Of Parameter)
        Private ReadOnly vEntities As New Dictionary(Of Guid, Entity)

        ' Stand-in: elements are made with a constructor and join their document at once.
        Protected Sub New(document As Document, name As String, category As BuiltInCategory)
            vDocument = document
            vName = name
            If category <> BuiltInCategory.INVALID Then vCategory = DB.Category.GetCategory(document, category)
            document.AddElement(Me)
        End Sub

        Friend Sub SetId(id As ElementId)
            vId = id
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return vDocument
            End Get
        End Property
        Public ReadOnly Property Id As ElementId
            Get
                Return vId
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String
            Get
                Return vName
            End Get
        End Property
        Public ReadOnly Property Category As Category
            Get
                Return vCategory
            End Get
        End Property

        ''' <summary>
        ''' Only FamilyInstance overrides this in the stub, so ElementType, Material and
        ''' IndependentTag all report no type. In Revit, typed elements such as walls and tags
        ''' return their type id.
        ''' </summary>
        Public Overridable Function GetTypeId() As ElementId
            Return ElementId.InvalidElementId
        End Function

        ''' The materials the element's (and its type's) ElementId parameters name.
        Public Function GetMaterialIds(returnPaintMaterials As Boolean) As ICollection(Of ElementId)
            ' returnPaintMaterials is ignored, and ids come only from ElementId parameters of the
            ' element and its type. Revit derives material ids from the element's geometry and
            ' uses the flag to choose between painted and non-painted materials.
            Dim owners As New List(Of Element) From {Me}
            Dim t = vDocument.GetElement(GetTypeId())
            If t IsNot Nothing Then owners.Add(t)
            Return owners.SelectMany(Function(o) o.vParameters).Where(Function(p) p.StorageType = StorageType.ElementId) _
                         .Select(Function(p) p.AsElementId()).Where(Function(i) TypeOf vDocument.GetElement(i) Is Material).Distinct().ToList()
        End Function

        Public Function LookupParameter(name As String) As Parameter
            Return vParameters.FirstOrDefault(Function(p) p.Definition.Name = name)
        End Function

        Friend Sub AddBuiltInParameter(name As String, id As BuiltInParameter, value As Object)
            vParameters.Add(New Parameter(Me, name, New ElementId(id), value, False))
        End Sub

        ' Extensible storage: the element keeps a copy of each entity, one per schema.
        Public Function GetEntity(schema As Schema) As Entity
            If schema Is Nothing Then Throw New ArgumentNullException("schema")
            Dim e As Entity = Nothing
            If vEntities.TryGetValue(schema.GUID, e) Then Return e.Copy()
            Return New Entity()
        End Function
        Public Sub SetEntity(entity As Entity)
            If entity Is Nothing OrElse Not entity.IsValid() Then Throw New ArgumentException("The entity is not valid.")
            vDocument.RequireTransaction()
            Dim g = entity.Schema.GUID
            Dim old As Entity = Nothing
            Dim had = vEntities.TryGetValue(g, old)
            vEntities(g) = entity.Copy()
            vDocument.RecordChange(Me, Nothing, Sub() If had Then vEntities(g) = old Else vEntities.Remove(g))
        End Sub
        Public Function DeleteEntity(schema As Schema) As Boolean
            vDocument.RequireTransaction()
            Dim g = schema.GUID
            Dim old As Entity = Nothing
            If Not vEntities.TryGetValue(g, old) Then Return False
            vEntities.Remove(g)
            vDocument.RecordChange(Me, Nothing, Sub() vEntities(g) = old)
            Return True
        End Function

        Public Overridable Function GetExternalResourceReference(resourceType As ExternalResourceType) As ExternalResourceReference
            Return Nothing
        End Function

        ' Change types for updater triggers.
        Public Shared Function GetChangeTypeElementAddition() As ChangeType
            Return New ChangeType(ChangeType.Kind.Addition, Nothing)
        End Function
        Public Shared Function GetChangeTypeParameter(parameterId As ElementId) As ChangeType
            Return New ChangeType(ChangeType.Kind.Parameter, parameterId)
        End Function
    End Class

    Public Class ElementType
        Inherits Element
        ''' Stand-in: a type named name in category; it has Revit's "Keynote" type parameter, unset.
        Public Sub New(document As Document, name As String, category As BuiltInCategory)
            MyBase.New(document, name, category)
            AddBuiltInParameter("Keynote", BuiltInParameter.KEYNOTE_PARAM, Nothing)
        End Sub
    End Class

    Public Class Family
        Inherits Element
        Private ReadOnly vSymbolIds As New HashSet(Of ElementId)
        ''' Stand-in: a loadable family in the document; add its types with New FamilySymbol(family, name).
        Public Sub New(document As Document, name As String, category As BuiltInCategory)
            MyBase.New(document, name, category)
        End Sub
        Friend Sub AddSymbol(id As ElementId)
            vSymbolIds.Add(id)
        End Sub
        Public Function GetFamilySymbolIds() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(vSymbolIds.Where(Function(i) Document.GetElement(i) IsNot Nothing))
        End Function
    End Class

    Public Class FamilySymbol
        Inherits ElementType
        Private vFamily As Family
        ''' Stand-in: a type of family.
        Public Sub New(family As Family, name As String)
            MyBase.New(family.Document, name, If(family.Category Is Nothing, BuiltInCategory.INVALID, family.Category.BuiltInCategory))
            vFamily = family
            family.AddSymbol(Id)
        End Sub
        Public ReadOnly Property FamilyName As String
            Get
                Return vFamily.Name
            End Get
        End Property
    End Class

    Public Class FamilyInstance
        Inherits Element
        Private vSymbol As FamilySymbol
        ''' Stand-in: an instance of symbol placed in its document (Revit: Document.Create.NewFamilyInstance).
        Public Sub New(symbol As FamilySymbol)
            MyBase.New(symbol.Document, symbol.Name, If(symbol.Category Is Nothing, BuiltInCategory.INVALID, symbol.Category.BuiltInCategory))
            vSymbol = symbol
        End Sub
        Public Overrides Function GetTypeId() As ElementId
            Return vSymbol.Id
        End Function
    End Class

    Public Class Material
        Inherits Element
        Private Sub New(document As Document, name As String)
            MyBase.New(document, name, BuiltInCategory.OST_Materials)
            AddBuiltInParameter("Keynote", BuiltInParameter.KEYNOTE_PARAM, Nothing)
        End Sub
        ''' <summary>
        ''' No name check is made here, so two materials can share a name. Revit's Material.Create
        ''' throws an ArgumentException when the name is already used by another material.
        ''' </summary>
        Public Shared Function Create(document As Document, name As String) As ElementId
            Return New Material(document, name).Id
        End Function
    End Class

    Public Class IndependentTag
        Inherits Element
        Private vTagged As ElementId
        ''' Stand-in: a tag of category (e.g. OST_KeynoteTags) on the element taggedId; it has a "Key Value".
        Public Sub New(document As Document, category As BuiltInCategory, taggedId As ElementId)
            MyBase.New(document, "Tag", category)
            vTagged = taggedId
            AddBuiltInParameter("Key Value", BuiltInParameter.KEY_VALUE, Nothing)
        End Sub
        Public Function GetTaggedLocalElementIds() As ISet(Of ElementId)
            Return New HashSet(Of ElementId) From {vTagged}
        End Function
    End Class

    Public Class ProjectInfo
        Inherits Element
        Friend Sub New(document As Document)
            MyBase.New(document, "Project Information", BuiltInCategory.OST_ProjectInformation)
        End Sub
    End Class

    Public Class View
        Inherits Element
        Friend Sub New(document As Document, name As String)
            MyBase.New(document, name, BuiltInCategory.OST_Views)
        End Sub
    End Class

End Namespace
