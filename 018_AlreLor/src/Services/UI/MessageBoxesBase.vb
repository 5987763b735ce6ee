Imports System.Windows.Forms

Namespace Services.UI
''' <summary>
''' Shared flow for every dialog: ask BeforeMessageBoxShow for permission, build the text from an
''' optional header, log it, then show it word-wrapped unless SuppressMessageBoxes is set;
''' subclasses supply only the actual Show.
''' </summary>
Public MustInherit Class MessageBoxesBase : Implements IMessageBoxes
    Public Property LogMessages As Boolean = True Implements IMessageBoxes.LogMessages
    ''' <summary>
    ''' Line width handed to StringHelpers.WordWrap for the displayed text; the logged text is not
    ''' wrapped.
    ''' </summary>
    Public Property WrapTextLength As Integer = 90
    ''' <summary>
    ''' Returning False cancels the dialog before anything is logged; the confirmation methods then
    ''' answer False or Cancel.
    ''' </summary>
    Public Property BeforeMessageBoxShow As Func(Of Boolean) = Nothing Implements IMessageBoxes.BeforeMessageBoxShow
    Public Overridable Property SuppressMessageBoxes As Boolean = False Implements IMessageBoxes.SuppressMessageBoxes

    ''' <summary>
    ''' The one member subclasses must supply; it receives already wrapped text and the caption
    ''' chosen by GetCaption.
    ''' </summary>
    Public MustOverride Function Show(Message As String, Caption As String, Buttons As MessageBoxButtonsEx, Icon As MessageBoxIconEx) As DialogResultEx

    ''' <summary>
    ''' Overridable so a subclass can replace the per-kind captions; a blank caption becomes
    ''' "Message Box".
    ''' </summary>
    Protected Overridable Function GetCaption(Caption As String) As String
        If (String.IsNullOrWhiteSpace(Caption)) Then
            Return "Message Box"
        End If
        Return Caption
    End Function

    Public Overridable Sub ShowError(ErrorMessage As String, Optional Header As String = "") Implements IMessageBoxes.ShowError
        If (BeforeMessageBoxShow IsNot Nothing) Then
            If (BeforeMessageBoxShow.Invoke() = False) Then
                Return
            End If
        End If
        Dim Caption = GetCaption("An error has occurred")
        ' A header, if any, goes on its own line above the message, so header "Save failed" and
        ' message "Disk full" give two lines.
        Dim ConcatinatedMessage As String = $"{If(Header <> "", Header & vbCrLf, "")}{ErrorMessage}"
        If (LogMessages = True) Then
            ' Errors log at Error level, warnings at Warning, and info and confirmations at Debug.
            CommonServiceProviders.Logger.Error(ConcatinatedMessage)
        End If
        ' When boxes are suppressed, the message is still logged.
        If (SuppressMessageBoxes = False) Then
            Show(WordWrap(ConcatinatedMessage), Caption, MessageBoxButtonsEx.OK, MessageBoxIconEx.Hand)
        End If
    End Sub

    Public Overridable Sub ShowInfo(Message As String, Optional Header As String = "") Implements IMessageBoxes.ShowInfo
        If (BeforeMessageBoxShow IsNot Nothing) Then
            If (BeforeMessageBoxShow.Invoke() = False) Then
                Return
            End If
        End If
        Dim Caption = GetCaption("Information")
        Dim ConcatinatedMessage As String = $"{If(Header <> "", Header & vbCrLf, "")}{Message}"
        If (LogMessages = True) Then
            CommonServiceProviders.Logger.Debug(ConcatinatedMessage)
        End If
        If (SuppressMessageBoxes = False) Then
            Show(WordWrap(ConcatinatedMessage), Caption, MessageBoxButtonsEx.OK, MessageBoxIconEx.Asterisk)
        End If
    End Sub

    Public Overridable Sub ShowWarning(Message As String, Optional Header As String = "") Implements IMessageBoxes.ShowWarning
        If (BeforeMessageBoxShow IsNot Nothing) Then
            If (BeforeMessageBoxShow.Invoke() = False) Then
                Return
            End If
        End If
        Dim Caption = GetCaption("Warning")
        Dim ConcatinatedMessage As String = $"{If(Header <> "", Header & vbCrLf, "")}{Message}"
        If (LogMessages = True) Then
            CommonServiceProviders.Logger.Warning(ConcatinatedMessage)
        End If
        If (SuppressMessageBoxes = False) Then
            Show(WordWrap(ConcatinatedMessage), Caption, MessageBoxButtonsEx.OK, MessageBoxIconEx.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Only an explicit Yes returns True; any other button, a vetoed dialog or a suppressed dialog
    ''' returns False, so False is the answer whenever no one clicked Yes.
    ''' </summary>
    Public Overridable Function ShowConfirm(Message As String, Optional Header As String = "") As Boolean Implements IMessageBoxes.ShowConfirm
        If (BeforeMessageBoxShow IsNot Nothing) Then
            If (BeforeMessageBoxShow.Invoke() = False) Then
                Return False
            End If
        End If
        Dim Caption = GetCaption("Confirm")
        Dim ConcatinatedMessage As String = $"{If(Header <> "", Header & vbCrLf, "")}{Message}"
        If (LogMessages = True) Then
            CommonServiceProviders.Logger.Debug(ConcatinatedMessage)
        End If
        If (SuppressMessageBoxes = False) Then
            ' Each answer is logged too, so the log shows what the user chose.
            If (Show(WordWrap(ConcatinatedMessage), Caption, MessageBoxButtonsEx.YesNo, MessageBoxIconEx.Question) = DialogResultEx.Yes) Then
                If (LogMessages = True) Then
                    CommonServiceProviders.Logger.Debug(" -> Your answer: YES")
                End If
                Return True
            Else
                If (LogMessages = True) Then
                    CommonServiceProviders.Logger.Debug(" -> Your answer: NO")
                End If
                Return False
            End If
        Else
            ' Suppressed confirmations are logged as an automatic No, so the log records that the
            ' question was skipped.
            If (LogMessages = True) Then
                CommonServiceProviders.Logger.Debug(" -> AUTO ANSWER: NO")
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Answers Cancel when BeforeMessageBoxShow vetoes the dialog but No when boxes are suppressed;
    ''' otherwise it returns the button pressed.
    ''' </summary>
    Public Overridable Function ShowConfirmYesNoCancel(Message As String, Optional Header As String = "") As DialogResultEx _
        Implements IMessageBoxes.ShowConfirmYesNoCancel

        If (BeforeMessageBoxShow IsNot Nothing) Then
            If (BeforeMessageBoxShow.Invoke() = False) Then
                Return DialogResultEx.Cancel
            End If
        End If
        Dim Caption = GetCaption("Confirm")
        Dim ConcatinatedMessage As String = $"{If(Header <> "", Header & vbCrLf, "")}{Message}"
        If (LogMessages = True) Then
            CommonServiceProviders.Logger.Debug(ConcatinatedMessage)
        End If
        If (SuppressMessageBoxes = False) Then
            Dim result = Show(WordWrap(ConcatinatedMessage), Caption, MessageBoxButtonsEx.YesNoCancel, MessageBoxIconEx.Question)
            If (LogMessages = True) Then
                ' The G format writes the enum member name, such as Yes or Cancel.
                CommonServiceProviders.Logger.Debug(" -> Your answer: " & result.ToString("G"))
            End If
            Return result
        Else
            If (LogMessages = True) Then
                CommonServiceProviders.Logger.Debug(" -> AUTO ANSWER: NO")
            End If
            Return DialogResultEx.No
        End If
    End Function

    ''' <summary>
    ''' Overridable so subclasses can change or skip wrapping.
    ''' </summary>
    Protected Overridable Function WordWrap(text As String) As String
        Return Utilities.StringHelpers.WordWrap(text, WrapTextLength)
    End Function
End Class
End Namespace
