' Sign-in models of the vendor API (POST /mk3/accounts) and the saved sign-in.

''' <summary>
''' Body of POST /mk3/accounts.
''' </summary>
Public Class Account
    Public Property grant_type As String
    Public Property username As String
    Public Property password As String
    Public Property userStatCADDesc As String
    Public Property userStatOS As String
End Class

''' <summary>
''' Answer of POST /mk3/accounts; state "1" is a successful sign-in.
''' </summary>
Public Class Account_Ret
    Public Property state As String
    Public Property data As Account_RetData
    Public Property message As ApiMessage
End Class

Public Class Account_RetData
    Public Property sessionkey As String
End Class

''' <summary>
''' The message the API returns with a refused request.
''' </summary>
Public Class ApiMessage
    Public Property title As String
    Public Property desc As String
    Public Property display As ApiMessageDisplay
End Class

Public Class ApiMessageDisplay
    Public Property content As String
End Class

''' <summary>
''' The sign-in read back from activationR3.txt.
''' </summary>
Public Class UsersLoginInfo
    Public Property username As String
    Public Property password As String
    Public Property sessionKey As String
End Class
