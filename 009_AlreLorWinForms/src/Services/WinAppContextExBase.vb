Imports AlreLor.Extensions
Imports AlreLor.Services.RunningApplication

Namespace Services
Public Class WinAppContextExBase
    Inherits AlreLor.Services.RunningApplication.AppContextExBase

    ''' <summary>
    ''' Only True is remembered in the field. Otherwise each read goes back to the configuration and
    ''' may prompt again. This getter either returns True or throws, so it never returns False.
    ''' </summary>
    Public Overrides ReadOnly Property IsEulaAccepted As Boolean
        Get
            If (m_bEulaAccepted IsNot Nothing AndAlso m_bEulaAccepted = True) Then
                Return True
            Else
                m_bEulaAccepted = False
                ' The key includes the application name and version, so each new version asks
                ' again. Boolean.Parse throws on stored text other than True or False, in any
                ' casing.
                Dim bIsAccepted As String = CommonServiceProviders.Configuration.GetConfig($"EulaIsAccepted_{AppContext.ApplicationNameAndVersion}")?.ToString()
                If (Not String.IsNullOrWhiteSpace(bIsAccepted) AndAlso Boolean.Parse(bIsAccepted)) Then
                    Me.m_bEulaAccepted = True
                    Return True ' accpeted before
                Else
                    Dim msg As String = $"Please read and understand the license agreement fully before clicking the ""Yes"" or ""I Agree"" button, downloading or using {AppContext.ApplicationName}. This is an agreement between you, the end-user, and the author of {AppContext.ApplicationName}. By installing and/or using this software you are agreeing to be bound by the terms of this agreement. If you do not agree with the terms of this license agreement, the software must be removed, including any installation files and archival files. Do you agree with the terms and conditions in <href=opendocument:Latest.EULA.rtf>this license agreement</href>? If you accept the license agreement, answer ""YES""."
                    ' Acceptance is written to the configuration before it is cached, so it
                    ' survives a restart.
                    If (frmQuestionHtmlForm.ShowQuestionDialog(Nothing, msg, "Please read and understand this license agreement") = Windows.Forms.DialogResult.Yes) Then
                        CommonServiceProviders.Configuration.SetConfig($"EulaIsAccepted_{AppContext.ApplicationNameAndVersion}", True)
                        m_bEulaAccepted = True
                    Else
                        msg = $"You are not allowed to use {AppContext.ApplicationName} without accepting the license agreement. If you do not agree with the terms of this license agreement, the software must be removed, including any installation files and archival files."
                        CommonServiceProviders.MessageBox.ShowWarning(msg, "")
                        ' Declining shows a warning and then throws, so callers must handle an
                        ' exception rather than a False result.
                        Throw New Exception(msg)
                    End If
                    Return m_bEulaAccepted
                End If
            End If
        End Get
    End Property

#Disable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Disable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Disable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Disable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.

    ''' <summary>
    ''' Nothing means the configuration has not been checked yet in this instance.
    ''' </summary>
    Private m_bEulaAccepted As Boolean? = Nothing


#Enable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Enable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Enable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.
#Enable Warning BC42306 ' XML comment tag 'param' has a 'name' attribute that does not match any language element found following the XML comment block.

End Class
End Namespace
