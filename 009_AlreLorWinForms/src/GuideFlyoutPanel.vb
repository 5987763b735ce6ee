''' <summary>
''' Flyout panel of a step-by-step guide: shows the lesson text with Back, Next and Skip buttons and
''' raises an event for each lesson change, for skipping and for finishing.
''' </summary>
Public Class GuideFlyoutPanel
    Inherits UserControl

    Public Event SetLesson(sender As Object, lesson As Integer)
    Public Event TutorialCanceled(sender As Object)
    Public Event TutorialFinished(sender As Object)

    Private ReadOnly lblText As New Label With {.Dock = DockStyle.Fill}
    Private ReadOnly btnNext As New Button With {.Text = "Next", .Dock = DockStyle.Right}
    Private ReadOnly btnBack As New Button With {.Text = "Back", .Dock = DockStyle.Right}
    Private ReadOnly btnSkip As New Button With {.Text = "Skip", .Dock = DockStyle.Left}
    Private ReadOnly m_CountLessons As Integer
    Private m_CurrentLesson As Integer

    Public Sub New(countLessons As Integer, changeTextSizeInPercent As Integer)
        m_CountLessons = countLessons
        Size = New Size(360, 140)
        If changeTextSizeInPercent <> 0 Then Font = New Font(Font.FontFamily, Font.Size * (100 + changeTextSizeInPercent) / 100)
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        buttons.Controls.AddRange({btnSkip, btnBack, btnNext})
        Controls.Add(lblText)
        Controls.Add(buttons)
        AddHandler btnNext.Click, Sub() CurrentLessonIndex += 1
        AddHandler btnBack.Click, Sub() If m_CurrentLesson > 0 Then CurrentLessonIndex -= 1
        AddHandler btnSkip.Click, Sub() RaiseEvent TutorialCanceled(Me)
    End Sub

    Public Property LabelText As String
        Get
            Return lblText.Text
        End Get
        Set(value As String)
            lblText.Text = value
        End Set
    End Property

    ''' <summary>Setting a lesson raises SetLesson; moving past the last lesson finishes the tutorial.</summary>
    Public Property CurrentLessonIndex As Integer
        Get
            Return m_CurrentLesson
        End Get
        Set(value As Integer)
            If value >= m_CountLessons Then
                RaiseEvent TutorialFinished(Me)
                Return
            End If
            m_CurrentLesson = value
            btnNext.Text = If(value = m_CountLessons - 1, "Finish", "Next")
            RaiseEvent SetLesson(Me, value)
        End Set
    End Property
End Class
