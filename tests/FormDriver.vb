' Fills the project's dialogs as a person would: while a command blocks in ShowDialog, a timer
' finds each new form, hands it to the test, and answers message boxes, keeping their texts.
Imports System.Reflection

Public Class FormDriver
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly m_seen As New HashSet(Of Form)
    Private ReadOnly m_handler As Action(Of Form)
    Private ReadOnly m_deadline As Date = Date.Now.AddSeconds(90)

    Public Sub New(ByVal handler As Action(Of Form))
        m_handler = handler
    End Sub

    ''' <summary>Runs the action (which shows dialogs) with the driver answering them.</summary>
    Public Sub Run(ByVal action As Action)
        Dim t As New Timer() With {.Interval = 150}
        AddHandler t.Tick, AddressOf Tick
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        If Date.Now > m_deadline Then
            ' A dialog nobody answers would hang the run: close them all, and the test fails.
            Messages.Add("timed out")
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                f.Close()
            Next
            Return
        End If
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse m_seen.Contains(f) Then Continue For
            m_seen.Add(f)
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(MessageText(f))
                ' OK where the box has it, as a person reading on would; else the box is closed.
                Dim ok = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK")
                f.BeginInvoke(New Action(Sub() If ok IsNot Nothing Then ok.PerformClick() Else f.Close()))
            Else
                ' Later, so that this tick returns and the timer goes on answering the dialogs the handler opens.
                f.BeginInvoke(New Action(Sub() m_handler(f)))
            End If
        Next
    End Sub

    ''' <summary>The message of a message box form.</summary>
    Private Shared Function MessageText(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function

    ''' <summary>Types a path into a file dialog's name box and presses Open (or Save), as a person would.</summary>
    Public Shared Sub ChooseFile(ByVal dialog As Form, ByVal path As String)
        dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
    End Sub

    ''' <summary>Presses a wizard's Next (Finish on the last page) button, as a person would.</summary>
    Public Shared Sub PressNext(ByVal wizard As WizardBase.WizardControl)
        Dim texts = {wizard.NextButtonText, wizard.FinishButtonText}
        Dim b = wizard.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().First(Function(x) texts.Contains(x.Text))
        If b.Enabled Then b.PerformClick()
    End Sub

    ''' <summary>Closes a dialog as its Cancel button would.</summary>
    Public Shared Sub Cancel(ByVal dialog As Form)
        dialog.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>Sets a private field of a form, where the form's own file dialog would have set it.</summary>
    Public Shared Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(target, value)
    End Sub
End Class

''' <summary>Mono's file dialog opens on the desktop folder, and where there is none (a fresh machine) it stops on a message box:
''' the tests give it the temp folder, before any form is made.</summary>
Public Class DesktopFolderAttribute
    Inherits Xunit.Sdk.BeforeAfterTestAttribute

    Public Overrides Sub Before(ByVal methodUnderTest As MethodInfo)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", IO.Path.GetTempPath())
    End Sub
End Class
