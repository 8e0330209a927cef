Imports System.ComponentModel

''' <summary>
''' The signed-in user's credentials and keynote display settings (VM_Main.Mk_Credentials), bound
''' by the Settings window.
''' </summary>
Public Class Cl_Credentials
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Every setter raises this after assigning its backing field, with no check for an unchanged
    ''' value, so bindings refresh on each assignment.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub RaisedOnPropertyChanged(PropertyName As String)
        ' The name is passed as a literal string and must match the property name exactly, or
        ' bindings on that property are not refreshed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Private _UserEmail As String
    Property UserEmail As String
        Get
            Return _UserEmail
        End Get
        Set(value As String)
            _UserEmail = value
            RaisedOnPropertyChanged("UserEmail")
        End Set
    End Property

    Private _UserPassword As String
    Property UserPassword As String
        Get
            Return _UserPassword
        End Get
        Set(value As String)
            _UserPassword = value
            RaisedOnPropertyChanged("UserPassword")
        End Set
    End Property

    Private _SessionToken As String
    ''' <summary>
    ''' The snapshot upload reads this value at the moment it runs and sends it as the sessionKey
    ''' request header.
    ''' </summary>
    Property SessionToken As String
        Get
            Return _SessionToken
        End Get
        Set(value As String)
            _SessionToken = value
            RaisedOnPropertyChanged("SessionToken")
        End Set
    End Property

    Private _Message As String
    Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            _Message = value
            RaisedOnPropertyChanged("Message")
        End Set
    End Property

    ''' <summary>
    ''' This initial text stays until something assigns the property. The snapshot upload appends
    ''' whatever is held here to its URL as the versionKey query parameter.
    ''' </summary>
    Private _VersionKey As String = "YOUR_VERSION_KEY"
    Property VersionKey As String
        Get
            Return _VersionKey
        End Get
        Set(value As String)
            _VersionKey = value
            RaisedOnPropertyChanged("VersionKey")
        End Set
    End Property

    ''' <summary>
    ''' Case code "1" to "5" (see formatCaseString); set from the specification summary.
    ''' </summary>
    Private _KeynoteDisplayPrefID As String
    ''' <summary>
    ''' The setter stores any string, with no check that it is one of the case codes.
    ''' </summary>
    Property KeynoteDisplayPrefID As String
        Get
            Return _KeynoteDisplayPrefID
        End Get
        Set(value As String)
            _KeynoteDisplayPrefID = value
            RaisedOnPropertyChanged("KeynoteDisplayPrefID")
        End Set
    End Property

    ''' <summary>
    ''' Words formatCaseString keeps as typed, separated by commas, semicolons or new lines.
    ''' </summary>
    Private _KeynoteDisplayExceptions As String
    ''' <summary>
    ''' Stored as the raw typed text; splitting on the separators happens where the words are used,
    ''' not here.
    ''' </summary>
    Property KeynoteDisplayExceptions As String
        Get
            Return _KeynoteDisplayExceptions
        End Get
        Set(value As String)
            _KeynoteDisplayExceptions = value
            RaisedOnPropertyChanged("KeynoteDisplayExceptions")
        End Set
    End Property

End Class
