' Handles the application's forms: it finds or creates a form by type, opens forms and user
' controls as MDI children of the main form or as standalone windows, and drives the working
' indicator around those steps. The main form comes from the constructor and is kept in a shared
' field, so all instances see the one supplied last. OpenForm pairs ShowWaitForm with
' CloseWaitForm, and both return at once when EnableWaitForm is false. The output, preview, notes
' and properties members are Overridable and here do nothing or return defaults.
Imports System.Windows.Forms
Imports AlreLor.Services.UI

Namespace Services
    Public Class ApplicationDxFormsServiceBase
        Implements IApplicationFormsService

        ' Properties.
        Private Shared m_MainForm As Form = Nothing
        ''' <summary>
        ''' Stands in for MdiChildren when there is no main form, so GetMdiChild can return forms it
        ''' created earlier.
        ''' </summary>
        Private m_ListOfForms As List(Of System.Windows.Forms.Form) = Nothing

        ' Constructor.
        Public Sub New(mainForm As Form)
            ' UserInteractive is false in a non-interactive process such as a service, and that
            ' turns the wait-form methods into no-ops.
            EnableWaitForm = System.Environment.UserInteractive

            m_MainForm = mainForm
        End Sub

        ''' <summary>
        ''' Matches only the exact runtime type, so a subclass of formType is not found. When
        ''' nothing matches and createIfNull is set, a new instance is created and then attached to
        ''' the main form or added to the list, but it is not shown. A non-public parameterless
        ''' constructor is accepted.
        ''' </summary>
        Public Overridable Function GetMdiChild(formType As Type, createIfNull As Boolean) As Form Implements IApplicationFormsService.GetMdiChild
            Dim iEnumerate As IEnumerable(Of Form)

            If MainForm IsNot Nothing Then
                iEnumerate = MainForm.MdiChildren
            Else
                If m_ListOfForms Is Nothing Then
                    m_ListOfForms = New List(Of System.Windows.Forms.Form)
                End If
                ' Closed forms are dropped first so that a disposed instance is never returned.
                m_ListOfForms.RemoveAll(Function(f) f.IsDisposed)
                iEnumerate = m_ListOfForms
            End If

            For Each itm In iEnumerate
                If itm.[GetType] Is formType Then
                    Return itm
                End If
            Next

            If Not createIfNull Then Return Nothing

            Dim frm As Form = DirectCast(System.Activator.CreateInstance(formType, True), Form)
            If MainForm IsNot Nothing Then
                frm.MdiParent = MainForm
            Else
                m_ListOfForms.Add(frm)
            End If
            Return frm
        End Function

        Public Sub CloseWaitForm() Implements IApplicationFormsService.CloseWaitForm
            Try
                If Not EnableWaitForm Then Return

                WorkingIndicator.Current.StopAnimation()
            Catch ex As Exception
                ' Rethrown only under a debugger; otherwise failures of the indicator are ignored.
                If System.Diagnostics.Debugger.IsAttached Then Throw
            End Try
        End Sub

        Public Sub ShowWaitForm(Optional caption As String = Nothing, Optional description As String = Nothing) Implements IApplicationFormsService.ShowWaitForm
            Try

                If Not EnableWaitForm Then Return

                ' A description is used only together with a caption; with no caption, the
                ' overload without text runs. The indicator sits over the active form, or over the
                ' global main form when no form is active.
                If Not String.IsNullOrEmpty(caption) AndAlso Not String.IsNullOrEmpty(description) Then
                    WorkingIndicator.Current.StartAnimation(If(Form.ActiveForm, GlobalProperties.AppForms.MainForm), caption, description)
                ElseIf Not String.IsNullOrEmpty(caption) Then
                    WorkingIndicator.Current.StartAnimation(If(Form.ActiveForm, GlobalProperties.AppForms.MainForm), caption)
                Else
                    WorkingIndicator.Current.StartAnimation(If(Form.ActiveForm, GlobalProperties.AppForms.MainForm))
                End If

            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then Throw
            End Try
        End Sub

        ''' <summary>
        ''' With no debugger attached, this method and the next two do nothing; with a debugger
        ''' attached, they throw.
        ''' </summary>
        Public Overridable Sub AppendOutput(content As Object) Implements IApplicationFormsService.AppendOutput
            If System.Diagnostics.Debugger.IsAttached Then Throw New System.NotImplementedException()
        End Sub

        Public Overridable Sub SetPreviewContent(content As Object) Implements IApplicationFormsService.SetPreviewContent
            If System.Diagnostics.Debugger.IsAttached Then Throw New System.NotImplementedException()
        End Sub

        Public Overridable Sub AddToNotes(content As Object) Implements IApplicationFormsService.AddToNotes
            If System.Diagnostics.Debugger.IsAttached Then Throw New System.NotImplementedException()
        End Sub

        Public Overridable Sub OpenForm(frm As System.Windows.Forms.Form, Optional bAlwaysAsSDI As Boolean = False, Optional bShowWaitForm As Boolean = True) Implements IApplicationFormsService.OpenForm
            ' A form that is already visible is not shown again; it is only focused below.
            If frm IsNot Nothing AndAlso frm.Visible = False Then
                Try
                    If bShowWaitForm Then
                        ShowWaitForm()
                    End If

                    ' Written through the global AppForms service, because the StatusBarText
                    ' setter of this class discards values.
                    GlobalProperties.AppForms.StatusBarText = "Loading form '" & frm.Text & "'..."

                    ' With no main form, the null-conditional gives Nothing, the comparison is not
                    ' True, and the form opens standalone.
                    If Not bAlwaysAsSDI AndAlso m_MainForm?.IsMdiContainer = True Then
                        ' Open form as mdi child.
                        frm.MdiParent = m_MainForm
                    End If

                    frm.Show()
                Finally
                    If bShowWaitForm Then
                        CloseWaitForm()
                    End If
                End Try
            End If

            If frm IsNot Nothing Then
                frm.Focus()
            End If
        End Sub

        ''' <summary>
        ''' Puts the control in a new XtraForm, filling it and titled with the control's Name, and
        ''' opens it through the Form overload.
        ''' </summary>
        Public Sub OpenForm(userctrl As UserControl, Optional bAlwaysAsSDI As Boolean = False, Optional bShowWaitForm As Boolean = True) Implements IApplicationFormsService.OpenForm
            Dim frm As New DevExpress.XtraEditors.XtraForm
            frm.Text = userctrl.Name
            userctrl.Dock = DockStyle.Fill

            frm.Controls.Add(userctrl)

            OpenForm(frm, bAlwaysAsSDI, bShowWaitForm)
        End Sub

        ' These functions would be used once we plan to extend this into the 'ide' type functionality.
        Public Overridable ReadOnly Property MainForm As Form Implements IApplicationFormsService.MainForm
            Get
                Return m_MainForm
            End Get
        End Property

        Public Property EnableWaitForm As Boolean

        Public Overridable Property StatusBarText As String Implements IApplicationFormsService.StatusBarText
            Get
                Return ""
            End Get
            Set(value As String)

            End Set
        End Property

        Public Overridable Property PropertiesObject As Object Implements IApplicationFormsService.PropertiesObject
            Get
                Return Nothing
            End Get
            Set(value As Object)

            End Set
        End Property

        Public Overridable ReadOnly Property PropertiesWindowVisible As Boolean Implements IApplicationFormsService.PropertiesWindowVisible
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property PreviewWindowVisible As Boolean Implements IApplicationFormsService.PreviewWindowVisible
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
