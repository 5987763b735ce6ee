' Supplies user credentials, answering from a cache shared by all instances when a key is given
' and otherwise asking the user through a login dialog. Only StoreCredentials fills the cache;
' GeteCredentials never adds dialog results to it.
Imports System.Collections.Concurrent
Imports System.Security
Imports AlreLor.Extensions
Imports UserAndPasswordModel = AlreLor.Services.UI.IUserAndPasswordProvider.UserAndPasswordModel

Namespace Services
Public Class UserAndPasswordProvider
    Implements AlreLor.Services.UI.IUserAndPasswordProvider


    Public Sub StoreCredentials(KeyVaultKey As String, creds As UserAndPasswordModel) Implements AlreLor.Services.UI.IUserAndPasswordProvider.StoreCredentials
        If (creds IsNot Nothing) Then
            ' The update delegate ignores the old entry, so a repeated key is replaced, while
            ' Nothing leaves any earlier entry in place.
            m_CredentialsCache.AddOrUpdate(KeyVaultKey, creds, Function(x, y) creds)
        End If
    End Sub
    ''' <summary>
    ''' Shared, so credentials stored through one provider are seen by every instance.
    ''' </summary>
    Protected Shared m_CredentialsCache As New ConcurrentDictionary(Of String, UserAndPasswordModel)

    Private m_LastUserName As String = $"{Environment.UserDomainName}\{Environment.UserName}"

    Public Function GeteCredentials(Optional KeyVaultKey As String = Nothing) As UserAndPasswordModel Implements AlreLor.Services.UI.IUserAndPasswordProvider.GeteCredentials
        Dim creds As UserAndPasswordModel = Nothing
        If (Not String.IsNullOrWhiteSpace(KeyVaultKey)) Then
            If (m_CredentialsCache.TryGetValue(KeyVaultKey, creds)) Then
                Return creds
            End If
        End If

        ' Reached when the key is blank or not cached.
        Using dlg As LoginForm = New LoginForm()
            dlg.UserName = m_LastUserName
            If (dlg.ShowDialog(Form.ActiveForm) = DialogResult.OK) Then
                m_LastUserName = dlg.UserName
                creds = New AlreLor.Services.UI.IUserAndPasswordProvider.UserAndPasswordModel(dlg.UserName, dlg.Password.ToSecureString())
            Else
                ' Cancelling returns Nothing, so callers must handle a missing result.
                Return Nothing
            End If
        End Using


        Return creds

    End Function

End Class
End Namespace
