Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace
''' <summary>
''' Provides and stores user credentials
''' </summary>
Public Interface IUserAndPasswordProvider

	''' <summary>
	''' Get credentials for the given key
	''' </summary>
	Function GeteCredentials(Optional KeyVaultKey As String = Nothing) As UserAndPasswordModel

	''' <summary>
	''' Store credentials under the given key
	''' </summary>
	Sub StoreCredentials(KeyVaultKey As String, creds As UserAndPasswordModel)

	''' <summary>
	''' The password stays a SecureString and this model never turns it into a plain String.
	''' </summary>
	Class UserAndPasswordModel
		''' <summary>
		''' Either argument may be Nothing. The constructor keeps exactly what it receives.
		''' </summary>
		Public Sub New(userName As String, password As System.Security.SecureString)
			_UserName = userName
			_Password = password
		End Sub

		Public ReadOnly Property UserName As String
		Public ReadOnly Property Password As System.Security.SecureString
	End Class
End Interface
End Namespace
