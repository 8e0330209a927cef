Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' One row of the specification detail tree (chapter, section, clause, keynote, project keynote or
''' an "Add Keynote" / "Add Custom Note" placeholder). The tree is saved to the .snap file as JSON.
''' </summary>
Public Class NodeData_SpecDetail
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub RaisedOnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Chapter or section number, clause number, keynote number, or the placeholder text.
    ''' </summary>
    Private _Number As String
    Property Number As String
        Get
            Return _Number
        End Get
        Set(value As String)
            _Number = value
            RaisedOnPropertyChanged("Number")
        End Set
    End Property

    Private _Title As String
    Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
            RaisedOnPropertyChanged("Title")
        End Set
    End Property

    ''' <summary>
    ''' Second-line (detail) text; exported as its own keynote numbered Number + ".".
    ''' </summary>
    Private _LineTwoText As String
    Property LineTwoText As String
        Get
            Return _LineTwoText
        End Get
        Set(value As String)
            _LineTwoText = value
            RaisedOnPropertyChanged("LineTwoText")
        End Set
    End Property

    ''' <summary>
    ''' Number of the parent node; "ProjectKeynote" for the project keynotes group.
    ''' </summary>
    Private _pNodeNumber As String
    Property pNodeNumber As String
        Get
            Return _pNodeNumber
        End Get
        Set(value As String)
            _pNodeNumber = value
            RaisedOnPropertyChanged("pNodeNumber")
        End Set
    End Property

    ''' <summary>
    ''' Style code read by the Font*SpecDetail converters.
    ''' </summary>
    Private _NodeStyle As Integer
    Property NodeStyle As Integer
        Get
            Return _NodeStyle
        End Get
        Set(value As Integer)
            _NodeStyle = value
            RaisedOnPropertyChanged("NodeStyle")
        End Set
    End Property

    Private _IsExpanded As Boolean
    Property IsExpanded As Boolean
        Get
            Return _IsExpanded
        End Get
        Set(value As Boolean)
            _IsExpanded = value
            RaisedOnPropertyChanged("IsExpanded")
        End Set
    End Property

    Private _IsSoftDeleted As Boolean
    Property IsSoftDeleted As Boolean
        Get
            Return _IsSoftDeleted
        End Get
        Set(value As Boolean)
            _IsSoftDeleted = value
            RaisedOnPropertyChanged("IsSoftDeleted")
        End Set
    End Property

    Private _UpToDate As Boolean
    Property UpToDate As Boolean
        Get
            Return _UpToDate
        End Get
        Set(value As Boolean)
            _UpToDate = value
            RaisedOnPropertyChanged("UpToDate")
        End Set
    End Property

    Private _DetailNoteViz As Visibility
    Property DetailNoteViz As Visibility
        Get
            Return _DetailNoteViz
        End Get
        Set(value As Visibility)
            _DetailNoteViz = value
            RaisedOnPropertyChanged("DetailNoteViz")
        End Set
    End Property

    ''' <summary>
    ''' The API item behind the row: NS_SpecData.Claus, Keynotes or Keynotes_Custom.
    ''' </summary>
    Private _MkRawNodeData As Object
    Property MkRawNodeData As Object
        Get
            Return _MkRawNodeData
        End Get
        Set(value As Object)
            _MkRawNodeData = value
            RaisedOnPropertyChanged("MkRawNodeData")
        End Set
    End Property

    ''' <summary>
    ''' The keynote table entry made from this row.
    ''' </summary>
    Private _cl_kn_NextGenDoc As cl_kn_NextGenDoc
    Property cl_kn_NextGenDoc As cl_kn_NextGenDoc
        Get
            Return _cl_kn_NextGenDoc
        End Get
        Set(value As cl_kn_NextGenDoc)
            _cl_kn_NextGenDoc = value
            RaisedOnPropertyChanged("cl_kn_NextGenDoc")
        End Set
    End Property

    Private _SubNodes As ObservableCollection(Of NodeData_SpecDetail)
    Property SubNodes As ObservableCollection(Of NodeData_SpecDetail)
        Get
            Return _SubNodes
        End Get
        Set(value As ObservableCollection(Of NodeData_SpecDetail))
            _SubNodes = value
            RaisedOnPropertyChanged("SubNodes")
        End Set
    End Property

End Class
