' Stand-in for ESRI.ArcGIS.ADF (ArcObjects .NET ADF): the command and tool base classes and the
' component-category registration, which has no registry to write to here.
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Implements ICommand

        Protected m_bitmap As System.Drawing.Bitmap
        Protected m_caption As String = ""
        Protected m_category As String = ""
        Protected m_message As String = ""
        Protected m_name As String = ""
        Protected m_toolTip As String = ""
        Protected m_enabled As Boolean = True

        Public MustOverride Sub OnCreate(ByVal hook As Object) Implements ICommand.OnCreate
        Public MustOverride Sub OnClick() Implements ICommand.OnClick
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ITool

        Protected m_cursor As System.Windows.Forms.Cursor

        Public Overridable Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ITool.OnMouseDown
        End Sub

        Public Overridable Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub

        Public Overridable Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ITool.OnMouseUp
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>Component categories. Registration writes nothing: there is no registry here.</summary>
    Public NotInheritable Class ControlsCommands
        Public Shared Sub Register(ByVal regKey As String)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
        End Sub
    End Class

    ''' <summary>
    ''' In this stub Register and Unregister do nothing with regKey, unlike the ADF, which adds or
    ''' removes the component-category entry under that registry key.
    ''' </summary>
    Public NotInheritable Class MxCommands
        Public Shared Sub Register(ByVal regKey As String)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
        End Sub
    End Class

End Namespace
