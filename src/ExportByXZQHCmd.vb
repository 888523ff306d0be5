' Adds a map command to ArcGIS, registered through COM, that opens the frmXZQHObjectClip dialog
' for the map given at construction. COM registration writes the class under the controls and
' ArcMap command categories, keyed by the fixed ClassId. OnCreate binds a hook helper and enables
' the command only when the hook gives an active view. OnClick hands m_pMap to InitForm; the
' parameterless constructor never sets m_pMap, so in that case the dialog receives Nothing.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.DataSourcesFile
''' <summary>
''' ComClass ties the COM identity to the three GUID constants below, and ProgId is the name COM
''' clients use to create the command.
''' </summary>
<ComClass(ExportByXZQHCmd.ClassId, ExportByXZQHCmd.InterfaceId, ExportByXZQHCmd.EventsId), _
 ProgId("DataPickup.ExportByXZQH")> _
Public NotInheritable Class ExportByXZQHCmd
    Inherits BaseCommand

#Region "COM 注册"

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' 需要添加或删除注册表信息。
        ' 不要修改此方法中的任何代码。

        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' 需要添加或删除注册表信息。
        ' 不要修改此方法中的任何代码。

        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string produce literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{ce4a9122-...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' The class is listed in both component categories, so MapControl/PageLayoutControl hosts
        ' and ArcMap can each find it.
        ControlsCommands.Register(regKey)
        MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Unregistration must build the same key and remove the same two categories that
        ' registration added.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Changing any of these GUIDs gives the class a new COM identity, and earlier registrations no
    ''' longer point at it.
    ''' </summary>
    Public Const ClassId As String = "ce4a9122-2e0c-4115-b9b7-1947a65f18d7"
    Public Const InterfaceId As String = "c6f6067a-b649-4c78-8dc0-f0300fcb728f"
    Public Const EventsId As String = "fa403511-04e8-47d1-b06f-b0c9b4925c04"

    ''' <summary>
    ''' Set in OnCreate and reset to Nothing when the hook cannot supply an active view.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' Assigned only by the IMap constructor; OnClick passes it to the form as it stands.
    ''' </summary>
    Private m_pMap As IMap

    Public Sub New()
        MyBase.New()
        m_category = ""  'localizable text
        m_caption = ""  'localizable text
        m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
        m_toolTip = ""  'localizable text
        m_name = "根据选择行政区划对象的图形提取数据" 'unique id, non-localizable

        Try
            ' The icon is an embedded resource named after the class, here "ExportByXZQHCmd.bmp".
            ' If it is missing, the error is only traced and the command has no bitmap.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Sub New(ByVal pmap As ESRI.ArcGIS.Carto.IMap)
        MyBase.New()
        m_category = ""  'localizable text
        m_caption = ""  'localizable text
        m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
        m_toolTip = ""  'localizable text
        m_name = "根据选择行政区划对象的图形提取数据" 'unique id, non-localizable

        Try
            ' The map is stored before the bitmap is loaded, so a failed bitmap load does not lose
            ' it.
            m_pMap = pmap
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass
        End If

        ' When hook is Nothing, neither the helper nor m_enabled is touched.
        If Not hook Is Nothing Then
            Try
                m_hookHelper.Hook = hook
                ' A hook that gives no active view counts the same as one that throws: the helper
                ' is dropped and the command is disabled.
                If m_hookHelper.ActiveView Is Nothing Then
                    m_hookHelper = Nothing
                End If
            Catch
                m_hookHelper = Nothing
            End Try

            If m_hookHelper Is Nothing Then
                m_enabled = False
            Else
                m_enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' The dialog is shown modally only when InitForm returns True. The form is disposed in both
    ''' cases.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pfrmXZQHClipobj As New frmXZQHObjectClip
        If pfrmXZQHClipobj.InitForm(m_pMap) = True Then
            pfrmXZQHClipobj.ShowDialog()
        End If
        pfrmXZQHClipobj.Dispose()
        pfrmXZQHClipobj = Nothing
    End Sub

End Class
