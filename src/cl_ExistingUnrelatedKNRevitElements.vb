' Carries one Revit element together with its keynote data: element and family names, the
' ElementId, keynote number and text, worksheet and clause GUIDs held as strings, category text
' and worksharing owner. It is a plain holder: setters store what they are given with no checks
' and raise no events, and nothing links the values to one another.
Imports Autodesk.Revit.DB
Public Class cl_ExistingUnrelatedKNRevitElements
    Private vElementName As String = ""
    ''' <summary>
    ''' Unlike the other strings, which start empty, this field has no initializer, so familyname
    ''' returns Nothing until it is assigned.
    ''' </summary>
    Private vFamilyname As String
    ''' <summary>
    ''' VB resolves member names without regard to case, but reflection or name-based binding
    ''' compares the exact lowercase spelling.
    ''' </summary>
    Public Property familyname() As String
        Get
            Return vFamilyname
        End Get
        Set(Value As String)
            vFamilyname = Value
        End Set
    End Property
    ''' <summary>
    ''' ElementName of Revit Element
    ''' </summary>
    ''' <returns></returns>
    Public Property ElementName() As String
        Get
            Return vElementName
        End Get
        Set(Value As String)
            vElementName = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing, so ElementID returns Nothing until it is set.
    ''' </summary>
    Private vElementID As ElementId = Nothing
    Private vKeynoteNo As String = ""
    ''' <summary>
    ''' Existing Keynote No
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteNo() As String
        Get
            Return vKeynoteNo
        End Get
        Set(Value As String)
            vKeynoteNo = Value
        End Set
    End Property

    ''' <summary>
    ''' The category is stored as text rather than as a Revit category object.
    ''' </summary>
    Private vCat As String = ""
    ''' <summary>
    ''' Revit CATID Text
    ''' </summary>
    ''' <returns></returns>
    Public Property Cat() As String
        Get
            Return vCat
        End Get
        Set(Value As String)
            vCat = Value
        End Set
    End Property

    Private vKeynoteText As String = ""
    ''' <summary>
    ''' Existing Keynote Text
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteText() As String
        Get
            Return vKeynoteText
        End Get
        Set(Value As String)
            vKeynoteText = Value
        End Set
    End Property
    Private vKeynoteWSGUID As String = ""
    ''' <summary>
    ''' Keynote Worksheet GUID
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteWSGUID() As String
        Get
            Return vKeynoteWSGUID
        End Get
        Set(Value As String)
            vKeynoteWSGUID = Value
        End Set
    End Property
    ''' <summary>
    ''' GUIDs are kept as text, and nothing here checks that a value parses as a GUID. The default
    ''' is an empty string.
    ''' </summary>
    Private vKeynoteClauseGUID As String = ""
    ''' <summary>
    ''' GUID of keynote
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteClauseGUID() As String
        Get
            Return vKeynoteClauseGUID
        End Get
        Set(Value As String)
            vKeynoteClauseGUID = Value
        End Set
    End Property

    ''' <summary>
    ''' Revit Element ID
    ''' </summary>
    ''' <returns></returns>
    Public Property ElementID() As ElementId
        Get
            Return vElementID
        End Get
        Set(Value As ElementId)
            vElementID = Value
        End Set
    End Property
    Private vOwnerName As String = ""
    ''' <summary>
    '''Worksharing Owner
    ''' </summary>
    ''' <returns></returns>
    Public Property OwnerName() As String
        Get
            Return vOwnerName
        End Get
        Set(Value As String)
            vOwnerName = Value
        End Set
    End Property
End Class
