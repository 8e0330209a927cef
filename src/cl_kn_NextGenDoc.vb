Imports Autodesk.Revit.DB
''' <summary>
''' One keynote document entry with its change flags. No change events are raised, so bound views do
''' not see later assignments.
''' </summary>
Public Class cl_kn_NextGenDoc
    Private vKeynoteNo As String = ""
    ''' <summary>
    ''' No of Keynote
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteNo As String
        Get
            Return vKeynoteNo
        End Get
        Set(value As String)
            vKeynoteNo = value
        End Set
    End Property
    Private vKeynoteText As String = ""
    ''' <summary>
    ''' Keynote Text
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteText As String
        Get
            Return vKeynoteText
        End Get
        Set(value As String)
            vKeynoteText = value
        End Set
    End Property
    Private vKeynoteText2 As String = ""
    ''' <summary>
    ''' Keynote Text2
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteText2 As String
        Get
            Return vKeynoteText2
        End Get
        Set(value As String)
            vKeynoteText2 = value
        End Set
    End Property
    Private vKeynoteParant As String = ""
    ''' <summary>
    ''' List and combo controls that show this object without a template or display path show the
    ''' parent text, not the keynote number. An empty parent shows as a blank item.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return vKeynoteParant
    End Function
    ''' <summary>
    ''' Parant of Clause
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteParant As String
        Get
            Return vKeynoteParant
        End Get
        Set(value As String)
            vKeynoteParant = value
        End Set
    End Property
    Private vKeynoteGUID As String = ""
    Public Property KeynoteGUID As String
        Get
            Return vKeynoteGUID
        End Get
        Set(value As String)
            vKeynoteGUID = value
        End Set
    End Property
    ''' <summary>
    ''' Any string is accepted; the values named in the summary are not enforced here.
    ''' </summary>
    Private vKeynoteType As String = ""
    ''' <summary>
    ''' KEynote type. Can be "Group" or "Element"
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteType As String
        Get
            Return vKeynoteType
        End Get
        Set(value As String)
            vKeynoteType = value
        End Set
    End Property
    Private vKeynoteStatus As String = ""
    ''' <summary>
    ''' Status of keynote.
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteStatus As String
        Get
            Return vKeynoteStatus
        End Get
        Set(value As String)
            vKeynoteStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Private vEleID As ElementId = Nothing
    ''' <summary>
    ''' Revit ElementID
    ''' </summary>
    ''' <returns></returns>
    Public Property EleID As ElementId
        Get
            Return vEleID
        End Get
        Set(value As ElementId)
            vEleID = value
        End Set
    End Property
    ''' <summary>
    ''' Backs KeynoteDeleted further down. vKeynoteModified, declared below, backs KeynoteModified;
    ''' field order in a class does not matter.
    ''' </summary>
    Private vKeynoteDeleted As Boolean = False
    ''' <summary>
    ''' Status of keynote if it is modified from Pending Files
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteModified As Boolean
        Get
            Return vKeynoteModified
        End Get
        Set(value As Boolean)
            vKeynoteModified = value
        End Set
    End Property
    ''' <summary>
    ''' The added, modified and deleted flags are independent; nothing here stops more than one
    ''' being True.
    ''' </summary>
    Private vKeynoteAdded As Boolean = False
    ''' <summary>
    ''' Status of keynote if it is added from Pending Files
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteAdded As Boolean
        Get
            Return vKeynoteAdded
        End Get
        Set(value As Boolean)
            vKeynoteAdded = value
        End Set
    End Property
    ''' <summary>
    ''' Status of keynote if it is deleted from Pending Files
    ''' </summary>
    ''' <returns></returns>
    Public Property KeynoteDeleted As Boolean
        Get
            Return vKeynoteDeleted
        End Get
        Set(value As Boolean)
            vKeynoteDeleted = value
        End Set
    End Property
    Private vKeynoteModified As Boolean = False
    ''' <summary>
    ''' Starts as Nothing, unlike most text fields here, which start empty.
    ''' </summary>
    Private vPersonModified As String
    ''' <summary>
    ''' Last person Modified
    ''' </summary>
    ''' <returns></returns>
    Public Property PersonModified As String
        Get
            Return vPersonModified
        End Get
        Set(value As String)
            vPersonModified = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text and never parsed here, so its format is whatever the caller stores.
    ''' </summary>
    Private vdateModified As String
    Public Property dateModified As String
        Get
            Return vdateModified
        End Get
        Set(value As String)
            vdateModified = value
        End Set
    End Property
    Private vKeynoteURL As String = ""
    Public Property KeynoteURL As String
        Get
            Return vKeynoteURL
        End Get
        Set(value As String)
            vKeynoteURL = value
        End Set
    End Property
End Class
