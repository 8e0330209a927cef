Imports Masterkey2026Revit

Public Class CredentialsTests

    <Fact>
    Public Sub CredentialsLineDecryptsFieldByFieldWithTheAddInsKeyOnly()
        Dim fields = {"jo", "jo@practice.example", "pa55|word", "session-123"}
        Dim writer As New EncryptStr("MasterKey")
        ' Fields are joined after encryption with |##|, so the | inside the password field does
        ' not break the split below.
        Dim line = String.Join("|##|", fields.Select(Function(f) writer.EncryptData(f)))

        ' As LogUserIn reads activationR3.txt: user|email|password|session.
        Dim splitUp = line.Split({"|##|"}, StringSplitOptions.None)
        Dim reader As New EncryptStr("MasterKey")
        Assert.Equal(fields, splitUp.Select(Function(f) reader.DecryptData(f)))

        Dim otherKey As New EncryptStr("Another")
        Dim decrypted As String = Nothing
        Try
            decrypted = otherKey.DecryptData(splitUp(2))
        Catch ex As Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual(fields(2), decrypted)
    End Sub

End Class
