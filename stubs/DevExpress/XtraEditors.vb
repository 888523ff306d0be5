' Stand-in for DevExpress.XtraEditors, the editor controls: each is the plain WinForms control it
' looks like, with the Properties the forms fill.
Imports System.Windows.Forms

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Ellipsis = 0
        Combo = 1
    End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines

        Public Sub New()
            Kind = ButtonPredefines.Ellipsis
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As EditorButton

        Public Sub New(ByVal button As EditorButton)
            Me.Button = button
        End Sub
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>The editor's settings: its buttons and, for a combo, its items.</summary>
    Public Class RepositoryItem
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Buttons As New EditorButtonCollection()
        Public Items As ComboBox.ObjectCollection

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits List(Of Controls.EditorButton)
    End Class

    ''' <summary>A text box with a "..." button at its right.</summary>
    Public Class ButtonEdit
        Inherits UserControl

        Public Event ButtonClick As Controls.ButtonPressedEventHandler
        Public ReadOnly Property Properties As New RepositoryItem()
        Private ReadOnly m_text As New TextBox() With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' One "..." button is drawn whatever Properties.Buttons holds, and ButtonClick always
        ''' reports Buttons(0) or a new default button. A DevExpress ButtonEdit draws a button for
        ''' each entry and reports the one pressed.
        ''' </summary>
        Private ReadOnly m_button As New Button() With {.Dock = DockStyle.Right, .Width = 24, .Text = "..."}
        Private ReadOnly m_tip As New ToolTip()

        Public Sub New()
            Controls.Add(m_text)
            Controls.Add(m_button)
            AddHandler m_button.Click, Sub() RaiseEvent ButtonClick(Me, New Controls.ButtonPressedEventArgs(If(Properties.Buttons.Count > 0, Properties.Buttons(0), New Controls.EditorButton())))
        End Sub

        Public Overrides Property Text As String
            Get
                Return m_text.Text
            End Get
            Set(ByVal value As String)
                m_text.Text = value
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return m_tip.GetToolTip(m_text)
            End Get
            Set(ByVal value As String)
                m_tip.SetToolTip(m_text, value)
            End Set
        End Property
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As RepositoryItem

        Public Sub New()
            ' The stub makes the list pick-only. A DevExpress ComboBoxEdit lets the user type text
            ' by default.
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New RepositoryItem() With {.Items = Items}
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
