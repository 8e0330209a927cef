Imports Autodesk.Revit.DB
''' <summary>
''' Plain record of an existing element and its keynote details. Setters raise no change event, so a
''' bound view does not show later assignments.
''' </summary>
Public Class cl_ExistingRevitElements
    ''' <summary>
    ''' Text fields start empty rather than Nothing, so reads need no null check. FamilyName is the
    ''' exception.
    ''' </summary>
    Private vElementName As String = ""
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
    ''' Starts as Nothing until assigned.
    ''' </summary>
    Private vFamilyName As String
    ''' <summary>
    ''' returns the Famiy (name) of Revit element
    ''' </summary>
    ''' <returns></returns>
    Public Property FamilyName() As String
        Get
            Return vFamilyName
        End Get
        Set(Value As String)
            vFamilyName = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned; check it before passing it to the Revit API.
    ''' </summary>
    Private vElementID As ElementId = Nothing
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
    ''' <summary>
    ''' GUIDs are held as text and are never parsed or checked here.
    ''' </summary>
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
    Private vOwnerName As String = ""
    ''' <summary>
    ''' Worksharing owner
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
    Private vCat As String = ""
    ''' <summary>
    ''' Revit CATID text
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
End Class
