' Holds three on/off flags, Edit, Delete and Reinstate, each starting True. Each property setter
' stores the value and then raises PropertyChanged with the property name, so bound listeners
' refresh.
Imports System.ComponentModel

Public Class RMC_MenuItems
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub RaisedOnPropertyChanged(_PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(_PropertyName))
    End Sub

    ''' <summary>
    ''' The backing fields are Public, so code that writes _edit, _delete or _reinstate directly
    ''' changes the value without any notification. Only assignments through the properties notify.
    ''' </summary>
    Public _edit As Boolean = True
    Public Property Edit() As Boolean
        Get
            Return _edit
        End Get
        Set(ByVal value As Boolean)
            _edit = value
            RaisedOnPropertyChanged("Edit")
        End Set
    End Property

    Public _delete As Boolean = True
    Public Property Delete() As Boolean
        Get
            Return _delete
        End Get
        Set(ByVal value As Boolean)
            _delete = value
            RaisedOnPropertyChanged("Delete")
        End Set
    End Property
    Public _reinstate As Boolean = True
    Public Property Reinstate() As Boolean
        Get
            Return _reinstate
        End Get
        Set(ByVal value As Boolean)
            _reinstate = value
            RaisedOnPropertyChanged("Reinstate")
        End Set
    End Property
End Class
