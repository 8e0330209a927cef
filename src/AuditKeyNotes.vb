Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' One keynote of the audit's keynote tree, with the keynotes under it.
''' </summary>
Public Class AuditKeyNotes
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every setter below calls this after assigning, even when the value is unchanged. The name
    ''' passed must match the property exactly, or bound views miss the change.
    ''' </summary>
    Sub RaisedOnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _KeyNoteNo As String
    Property KeyNoteNo As String
        Get
            Return _KeyNoteNo
        End Get
        Set(value As String)
            _KeyNoteNo = value
            RaisedOnPropertyChanged("KeyNoteNo")
        End Set
    End Property

    Private _KeyNoteText As String
    Property KeyNoteText As String
        Get
            Return _KeyNoteText
        End Get
        Set(value As String)
            _KeyNoteText = value
            RaisedOnPropertyChanged("KeyNoteText")
        End Set
    End Property

    ''' <summary>
    ''' Each node starts with its own empty collection, so children can be added at once. Adding to
    ''' it notifies through the collection itself, while only replacing it raises SubNodes.
    ''' </summary>
    Private _SubNodes As New ObservableCollection(Of AuditKeyNotes)
    Property SubNodes As ObservableCollection(Of AuditKeyNotes)
        Get
            Return _SubNodes
        End Get
        Set(value As ObservableCollection(Of AuditKeyNotes))
            _SubNodes = value
            RaisedOnPropertyChanged("SubNodes")
        End Set
    End Property

End Class
