' Runs a multi-step on-screen tutorial built on the DevExpress adorner guide. Both constructors
' build a GuideFlyoutPanel sized to the lesson count, attach one Guide to an AdornerUIManager on
' the owner form, and answer the manager's flyout query with that panel. StartTutorial shows the
' guides. Each SetLesson event from the panel resets the guide to the defaults, fills the label
' from the loaded text lines if there are any, and then calls the caller's lesson callback. The
' finish and cancel events hide the guides and call the optional callbacks.
Imports System.IO
Imports DevExpress.Utils.VisualEffects

Public Class StepByStepGuide
    Public WithEvents PanelTutorial As GuideFlyoutPanel = Nothing
    Private WithEvents adornerUIManager As AdornerUIManager = Nothing
    Public Property Guide As Guide = Nothing

    Public WithEvents Owner As Form
    Private OnSetLesson As Action(Of Integer)
    Private OnTutorialFinished As Action
    Private OnTutorialSkipped As Action

    ''' <summary>
    ''' One formatted text per lesson, read from the help file. It stays Nothing when the
    ''' count-based constructor is used, and in that case the caller supplies the label text through
    ''' LabelText.
    ''' </summary>
    Public TutorailLines As String() = Nothing

    Public Sub New(owner As Form,
                    StepByStepName As String,
                    OnSetLesson As Action(Of Integer),
                    Optional OnTutorialFinished As Action = Nothing,
                    Optional OnTutorialSkipped As Action = Nothing,
                    Optional ChangeTextSizeInPercent As Integer = 0)

        If TutorailLines Is Nothing OrElse System.Diagnostics.Debugger.IsAttached Then
            ' The file is found under the Help folder next to the executable, named from the guide
            ' name and the application code name, and holds one lesson per line. A missing file
            ' throws here, and nothing catches it.
            TutorailLines = File.ReadAllLines(Path.Combine(Application.StartupPath, $"Help\{StepByStepName}.{AppContext.ApplicationCodeName}.stepbystep"))
        End If

        Me.Owner = owner

        Me.OnSetLesson = OnSetLesson
        Me.OnTutorialFinished = OnTutorialFinished
        Me.OnTutorialSkipped = OnTutorialSkipped

        ' The panel's lesson count comes from the number of lines, so every lesson has exactly one
        ' text line.
        PanelTutorial = New GuideFlyoutPanel(TutorailLines.Length, ChangeTextSizeInPercent)
        adornerUIManager = New AdornerUIManager()
        ' BeginInit and EndInit wrap the setup of the element, the owner and the navigation flags,
        ' so the manager applies them as a single batch.
        adornerUIManager.BeginInit()

        Guide = New Guide
        Guide.Properties.AllowFlyoutPanel = DevExpress.Utils.DefaultBoolean.True

        adornerUIManager.Elements.Add(Guide)
        adornerUIManager.Owner = Owner
        adornerUIManager.AllowArrowKeysNavigation = True
        adornerUIManager.AllowTabNavigation = True

        ' The manager asks for the flyout content through this event, and every request gets the
        ' same PanelTutorial instance.
        AddHandler adornerUIManager.QueryGuideFlyoutControl, AddressOf OnQueryGuideFlyoutControl

        adornerUIManager.EndInit()
    End Sub

    Public Sub New(owner As Form,
                    CountLessons As Integer,
                    OnSetLesson As Action(Of Integer),
                    Optional OnTutorialFinished As Action = Nothing,
                    Optional OnTutorialSkipped As Action = Nothing,
                    Optional ChangeTextSizeInPercent As Integer = 0)

        ' These asserts only run in debug builds. In a release build, a null callback fails later,
        ' when the first lesson is set.
        Debug.Assert(CountLessons > 0)
        Debug.Assert(OnSetLesson IsNot Nothing)
        Me.Owner = owner

        Me.OnSetLesson = OnSetLesson
        Me.OnTutorialFinished = OnTutorialFinished
        Me.OnTutorialSkipped = OnTutorialSkipped

        PanelTutorial = New GuideFlyoutPanel(CountLessons, ChangeTextSizeInPercent)
        adornerUIManager = New AdornerUIManager()
        adornerUIManager.BeginInit()

        Guide = New Guide
        Guide.Properties.AllowFlyoutPanel = DevExpress.Utils.DefaultBoolean.True

        adornerUIManager.Elements.Add(Guide)
        adornerUIManager.Owner = Owner
        adornerUIManager.AllowArrowKeysNavigation = True
        adornerUIManager.AllowTabNavigation = True

        AddHandler adornerUIManager.QueryGuideFlyoutControl, AddressOf OnQueryGuideFlyoutControl

        adornerUIManager.EndInit()
    End Sub

    Private Sub OnQueryGuideFlyoutControl(ByVal sender As Object, ByVal e As QueryGuideFlyoutControlEventArgs)
        e.Control = PanelTutorial
    End Sub

    Public Sub StartTutorial(Optional startLesson As Integer = 0)
        Try
            ' The guide starts with no highlighted element until a lesson callback assigns one.
            Guide.TargetElement = Nothing
            PanelTutorial.CurrentLessonIndex = startLesson
            adornerUIManager.ShowGuides = DevExpress.Utils.DefaultBoolean.True
            adornerUIManager.Show()
        Catch ex As Exception
            ExceptionHandler.HandleWarningException("Sorry. I can't start the guide.", ex)
        End Try
    End Sub

    ' Properties
    Public Property TargetElement As Object
        Get
            Return Guide.TargetElement
        End Get
        Set(value As Object)
            Guide.TargetElement = value
        End Set
    End Property

    Public Property DefaultTargetElementRegion As TargetElementRegion = TargetElementRegion.Control

    Public Property TargetElementRegion As TargetElementRegion
        Get
            Return Guide.TargetElementRegion
        End Get
        Set(value As TargetElementRegion)
            Guide.TargetElementRegion = value
        End Set
    End Property


    Public Property DefaultFlyoutLocation As GuideFlyoutLocation? = Nothing

    Public Property FlyoutLocation As GuideFlyoutLocation?
        Get
            Return Me.Guide.Properties.FlyoutLocation
        End Get
        Set(value As GuideFlyoutLocation?)
            Me.Guide.Properties.FlyoutLocation = value
        End Set
    End Property


    Public Property LabelText As String
        Get
            Return PanelTutorial.LabelText
        End Get
        Set(value As String)
            PanelTutorial.LabelText = value
        End Set
    End Property


    Private Sub panelTutorial_SetLesson(sender As Object, lesson As Integer) Handles PanelTutorial.SetLesson
        Try
            ' The region and flyout location go back to their defaults before the callback runs.
            ' Overrides that the callback sets then last only for the current lesson.
            Guide.TargetElementRegion = DefaultTargetElementRegion
            Me.Guide.Properties.FlyoutLocation = DefaultFlyoutLocation
            If TutorailLines IsNot Nothing Then
                LabelText = String.Format(TutorailLines(lesson Mod TutorailLines.Length), AppContext.ApplicationName, AppContext.ApplicationCodeName, AppContext.ApplicationVersion)
            End If
            ' The callback runs after the label is set, so it can still replace the text or move
            ' TargetElement for this lesson.
            OnSetLesson.Invoke(lesson)
        Catch ex As Exception
            ' Errors are reported as a warning rather than thrown, so one failing lesson does not
            ' take down the owner form.
            ExceptionHandler.HandleWarningException("Sorry. I can't set the lesson " & lesson & ".", ex)
        End Try
    End Sub

    Private Sub panelTutorial_EndTutorial(sender As Object) Handles PanelTutorial.TutorialCanceled
        Try
            ' The guides are hidden before the skip callback runs. They stay hidden even if the
            ' callback throws.
            adornerUIManager.ShowGuides = DevExpress.Utils.DefaultBoolean.False
            OnTutorialSkipped?.Invoke()
        Catch ex As Exception
            ExceptionHandler.HandleWarningException("Sorry. Unexpected error in the guide (Action Skip).", ex)
        End Try
    End Sub

    Private Sub panelTutorial_TutorialFinished(sender As Object) Handles PanelTutorial.TutorialFinished
        Try
            adornerUIManager.ShowGuides = DevExpress.Utils.DefaultBoolean.False
            OnTutorialFinished?.Invoke()
        Catch ex As Exception
            ExceptionHandler.HandleWarningException("Sorry. Unexpected error in the guide. (Action Finish).", ex)
        End Try
    End Sub
End Class
