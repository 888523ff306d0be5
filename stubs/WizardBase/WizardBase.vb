' Stand-in for WizardBase, the wizard control library: steps are panels shown one at a time above
' the Back / Next (Finish on the last step) / Cancel / Help buttons. Next and Back fire before
' the page moves, with CurrentStepIndex the page being left; a handler may change the index,
' and the wizard then moves one page on from it.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WizardBase

    Public Class WizardClickEventArgs
        Inherits EventArgs
    End Class

    Public Class WizardNextButtonClickEventArgs
        Inherits WizardClickEventArgs
    End Class

    ''' <summary>A page of the wizard: a title and subtitle over the page's controls.</summary>
    Public Class WizardStep
        Inherits Panel

        Public Property Title As String = ""
        Public Property Subtitle As String = ""
        Public Property TitleFont As Font = New Font(FontFamily.GenericSansSerif, 8.25F, FontStyle.Bold)
        Public Property SubtitleFont As Font = New Font(FontFamily.GenericSansSerif, 8.25F)
        Public Property BindingImage As Image

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawString(Title, TitleFont, Brushes.Black, 8, 4)
            e.Graphics.DrawString(Subtitle.Trim(), SubtitleFont, Brushes.Black, 16, 20)
        End Sub
    End Class

    Public Class IntermediateStep
        Inherits WizardStep
    End Class

    ''' <summary>The welcome page, with its icon and left panel colour.</summary>
    Public Class StartStep
        Inherits WizardStep
        Public Property Icon As Image
        Public Property LeftPanelBackColor As Color = SystemColors.ControlDark
    End Class

    Public Class WizardControl
        Inherits UserControl

        Public Event NextButtonClick(ByVal sender As WizardControl, ByVal args As WizardNextButtonClickEventArgs)
        Public Event BackButtonClick(ByVal sender As WizardControl, ByVal args As WizardClickEventArgs)
        Public Event FinishButtonClick As EventHandler
        Public Event CancelButtonClick As EventHandler

        Public ReadOnly WizardSteps As New List(Of WizardStep)
        Private ReadOnly m_page As New Panel() With {.Dock = DockStyle.Fill}
        Private ReadOnly m_buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        Private ReadOnly m_help As New Button(), m_cancel As New Button(), m_next As New Button(), m_back As New Button()
        Private m_index As Integer = -1
        Private m_nextText As String = "Next >"

        Public Sub New()
            For Each b In {m_help, m_cancel, m_next, m_back}
                b.Width = 80
                m_buttons.Controls.Add(b)
            Next
            Controls.Add(m_page)
            Controls.Add(m_buttons)
            AddHandler m_next.Click, AddressOf OnNext
            AddHandler m_back.Click, AddressOf OnBack
            AddHandler m_cancel.Click, Sub() RaiseEvent CancelButtonClick(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If m_index < 0 AndAlso WizardSteps.Count > 0 Then CurrentStepIndex = 0
        End Sub

        ''' <summary>The page shown; setting it shows that page.</summary>
        Public Property CurrentStepIndex As Integer
            Get
                Return m_index
            End Get
            Set(ByVal value As Integer)
                m_index = Math.Max(0, Math.Min(WizardSteps.Count - 1, value))
                m_page.Controls.Clear()
                Dim s = WizardSteps(m_index)
                s.Dock = DockStyle.Fill
                m_page.Controls.Add(s)
                m_back.Enabled = BackButtonEnabled AndAlso m_index > 0
                m_next.Text = If(m_index = WizardSteps.Count - 1, FinishButtonText, m_nextText)
            End Set
        End Property

        Private Sub OnNext(ByVal sender As Object, ByVal e As EventArgs)
            If m_index = WizardSteps.Count - 1 Then
                RaiseEvent FinishButtonClick(Me, EventArgs.Empty)
                Return
            End If
            RaiseEvent NextButtonClick(Me, New WizardNextButtonClickEventArgs())
            CurrentStepIndex = m_index + 1
        End Sub

        Private Sub OnBack(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent BackButtonClick(Me, New WizardClickEventArgs())
            CurrentStepIndex = m_index - 1
        End Sub

        Public Property NextButtonEnabled As Boolean
            Get
                Return m_next.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_next.Enabled = value
            End Set
        End Property

        Public Property NextButtonText As String
            Get
                Return m_nextText
            End Get
            Set(ByVal value As String)
                m_nextText = value
                If m_index < WizardSteps.Count - 1 Then m_next.Text = value
            End Set
        End Property

        Public Property NextButtonVisible As Boolean
            Get
                Return m_next.Visible
            End Get
            Set(ByVal value As Boolean)
                m_next.Visible = value
            End Set
        End Property

        Public Property FinishButtonText As String = "Finish"
        Public Property BackButtonEnabled As Boolean = True

        Public Property BackButtonText As String
            Get
                Return m_back.Text
            End Get
            Set(ByVal value As String)
                m_back.Text = value
            End Set
        End Property

        Public Property BackButtonVisible As Boolean
            Get
                Return m_back.Visible
            End Get
            Set(ByVal value As Boolean)
                m_back.Visible = value
            End Set
        End Property

        Public Property CancelButtonEnabled As Boolean
            Get
                Return m_cancel.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_cancel.Enabled = value
            End Set
        End Property

        Public Property CancelButtonText As String
            Get
                Return m_cancel.Text
            End Get
            Set(ByVal value As String)
                m_cancel.Text = value
            End Set
        End Property

        Public Property CancelButtonVisible As Boolean
            Get
                Return m_cancel.Visible
            End Get
            Set(ByVal value As Boolean)
                m_cancel.Visible = value
            End Set
        End Property

        Public Property HelpButtonEnabled As Boolean
            Get
                Return m_help.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_help.Enabled = value
            End Set
        End Property

        Public Property HelpButtonText As String
            Get
                Return m_help.Text
            End Get
            Set(ByVal value As String)
                m_help.Text = value
            End Set
        End Property

        Public Property HelpButtonVisible As Boolean
            Get
                Return m_help.Visible
            End Get
            Set(ByVal value As Boolean)
                m_help.Visible = value
            End Set
        End Property
    End Class

End Namespace
