' Stand-in for ESRI.ArcGIS.Framework and ESRI.ArcGIS.GeoDatabaseUI (ArcObjects): the property
' sheet and the query page. EditProperties shows a small dialog that asks for the where clause.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Framework

    Public Interface IComPropertyPage
        Property Title As String
    End Interface

    Public Interface IComPropertySheet
        Property Title As String
        Property HideHelpButton As Boolean
        Property HideApplyButton As Boolean
        Sub AddCategoryID(ByVal categoryID As UID)
        Sub AddPage(ByVal page As IComPropertyPage)
        Function EditProperties(ByVal objects As ISet, ByVal hWnd As Integer) As Boolean
    End Interface

    ''' <summary>A page the sheet can show: its controls, and what OK keeps.</summary>
    Public Interface IPropertyPageContent
        Function CreateControl() As Control
        Sub Apply()
    End Interface

    Public Class ComPropertySheet
        Implements IComPropertySheet

        Private ReadOnly m_pages As New List(Of IComPropertyPage)

        Public Property Title As String = "" Implements IComPropertySheet.Title
        Public Property HideHelpButton As Boolean Implements IComPropertySheet.HideHelpButton
        Public Property HideApplyButton As Boolean Implements IComPropertySheet.HideApplyButton

        ''' <summary>
        ''' The body is empty here. ArcObjects adds the property pages registered in that component
        ''' category, but this sheet shows only the pages passed to AddPage.
        ''' </summary>
        Public Sub AddCategoryID(ByVal categoryID As UID) Implements IComPropertySheet.AddCategoryID
        End Sub

        Public Sub AddPage(ByVal page As IComPropertyPage) Implements IComPropertySheet.AddPage
            m_pages.Add(page)
        End Sub

        ''' <summary>Shows the pages in one dialog; OK applies them and returns True.</summary>
        Public Function EditProperties(ByVal objects As ISet, ByVal hWnd As Integer) As Boolean Implements IComPropertySheet.EditProperties
            ' The objects and hWnd arguments are not used, so the dialog has no owner window and
            ' opens centred on the screen instead of over the caller's window.
            Using dlg As New Form() With {.Text = Title, .Width = 460, .Height = 200, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen}
                Dim tabs As New TabControl() With {.Dock = DockStyle.Fill}
                For Each p In m_pages
                    Dim tab As New TabPage(p.Title)
                    Dim content = TryCast(p, IPropertyPageContent)
                    If content IsNot Nothing Then tab.Controls.Add(content.CreateControl())
                    tabs.TabPages.Add(tab)
                Next
                Dim ok As New Button() With {.Name = "btnOK", .Text = "确定", .DialogResult = DialogResult.OK}
                Dim cancel As New Button() With {.Name = "btnCancel", .Text = "取消", .DialogResult = DialogResult.Cancel}
                Dim bar As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
                bar.Controls.Add(cancel)
                bar.Controls.Add(ok)
                dlg.Controls.Add(tabs)
                dlg.Controls.Add(bar)
                dlg.AcceptButton = ok
                dlg.CancelButton = cancel
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                For Each content In m_pages.OfType(Of IPropertyPageContent)()
                    content.Apply()
                Next
                Return True
            End Using
        End Function
    End Class

    Public Class ComPropertySheetClass
        Inherits ComPropertySheet
    End Class

End Namespace

Namespace ESRI.ArcGIS.GeoDatabaseUI

    Public Interface IQueryPropertyPage
        Property Table As ITable
        ReadOnly Property QueryFilter As IQueryFilter
    End Interface

    ''' <summary>The query page: the table's field names for reference and a box for the where clause.</summary>
    Public Class QueryPropertyPage
        Implements IQueryPropertyPage, Framework.IComPropertyPage, Framework.IPropertyPageContent

        Private ReadOnly m_filter As New QueryFilter()
        Private m_box As TextBox

        Public Property Table As ITable Implements IQueryPropertyPage.Table
        Public Property Title As String = "" Implements Framework.IComPropertyPage.Title

        Public ReadOnly Property QueryFilter As IQueryFilter Implements IQueryPropertyPage.QueryFilter
            Get
                Return m_filter
            End Get
        End Property

        Public Function CreateControl() As Control Implements Framework.IPropertyPageContent.CreateControl
            Dim panel As New Panel() With {.Dock = DockStyle.Fill}
            Dim names = Enumerable.Range(0, Table.Fields.FieldCount).Select(Function(i) Table.Fields.Field(i).Name)
            panel.Controls.Add(New Label() With {.Text = String.Join(", ", names), .Left = 8, .Top = 8, .Width = 420})
            m_box = New TextBox() With {.Name = "txtWhere", .Text = m_filter.WhereClause, .Left = 8, .Top = 32, .Width = 420}
            panel.Controls.Add(m_box)
            Return panel
        End Function

        Public Sub Apply() Implements Framework.IPropertyPageContent.Apply
            m_filter.WhereClause = m_box.Text
        End Sub
    End Class

    Public Class QueryPropertyPageClass
        Inherits QueryPropertyPage
    End Class

End Namespace
