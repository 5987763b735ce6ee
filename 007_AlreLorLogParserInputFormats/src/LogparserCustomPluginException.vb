''' <summary>
''' Exception that writes its message to CommonServiceProviders.Logger.Error as soon as it is
''' constructed, passing the inner exception along when one is given. The inner-only form logs the
''' inner exception's message, and the parameterless form logs nothing.
''' </summary>
Public Class LogparserCustomPluginException
  Inherits AlreLor.Services.GlobalExcStackReportingException

  Public Sub New()

  End Sub
  Public Sub New(ByVal message As String)
    MyBase.New(message)
    CommonServiceProviders.Logger.Error(message, Nothing)
  End Sub
  Public Sub New(ByVal innerException As Exception)
    MyBase.New(innerException.Message, innerException)
    CommonServiceProviders.Logger.Error(innerException.Message, Nothing)
  End Sub
  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
    CommonServiceProviders.Logger.Error(message, innerException)
  End Sub


End Class
