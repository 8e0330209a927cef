' Holds one row of an unassigned-element audit: an element's ID, name, category, existing keynote
' and owner as text, plus the keynote chosen for it and a modified flag. Each setter stores the
' value and then raises PropertyChanged with its property name, so any listener bound to an
' instance sees every change. Getters have no side effects.
Imports System.ComponentModel

Public Class Audit_UnassignedElements
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Passes the name through unchanged, so a listener that matches on names reacts only when it
    ''' equals the property's exact name. With no handlers attached, RaiseEvent does nothing.
    ''' </summary>
    Sub RaisedOnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _ElementID As String
    Property ElementID As String
        Get
            Return _ElementID
        End Get
        Set(value As String)
            _ElementID = value
            ' Fires on every assignment, including one that repeats the current value.
            RaisedOnPropertyChanged("ElementID")
        End Set
    End Property

    Private _ElementName As String
    Property ElementName As String
        Get
            Return _ElementName
        End Get
        Set(value As String)
            _ElementName = value
            RaisedOnPropertyChanged("ElementName")
        End Set
    End Property

    Private _ExistingKeynote As String
    Property ExistingKeynote As String
        Get
            Return _ExistingKeynote
        End Get
        Set(value As String)
            _ExistingKeynote = value
            RaisedOnPropertyChanged("ExistingKeynote")
        End Set
    End Property

    Private _ElementCategory As String
    Property ElementCategory As String
        Get
            Return _ElementCategory
        End Get
        Set(value As String)
            _ElementCategory = value
            RaisedOnPropertyChanged("ElementCategory")
        End Set
    End Property

    ''' <summary>
    ''' Field initializers do not run the setter, so a new row starts at this text without raising
    ''' PropertyChanged.
    ''' </summary>
    Private _NewAssignedKeynote As String = "Leave Unassigned"
    Property NewAssignedKeynote As String
        Get
            Return _NewAssignedKeynote
        End Get
        Set(value As String)
            _NewAssignedKeynote = value
            RaisedOnPropertyChanged("NewAssignedKeynote")
        End Set
    End Property

    Private _Modified As Boolean = False
    Property Modified As Boolean
        Get
            Return _Modified
        End Get
        Set(value As Boolean)
            _Modified = value
            RaisedOnPropertyChanged("Modified")
        End Set
    End Property

    Private _Owner As String
    Property Owner As String
        Get
            Return _Owner
        End Get
        Set(value As String)
            _Owner = value
            RaisedOnPropertyChanged("Owner")
        End Set
    End Property

End Class
