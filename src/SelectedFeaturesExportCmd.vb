' Provides an ArcGIS command that opens the frmSelectedObjectClip dialog for the features
' currently selected in the focus map. COM registration adds the class to the ArcGIS controls
' command category under its CLSID key. The host must call OnCreate first, which binds the hook to
' a HookHelper. OnClick then reads the focus map through that helper, stops with a message box
' when nothing is selected, and otherwise shows the dialog modally and disposes it.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices

Imports System
Imports System.Drawing
Imports System.Windows.Forms

<ComClass(SelectedFeaturesExportCmd.ClassId, SelectedFeaturesExportCmd.InterfaceId, SelectedFeaturesExportCmd.EventsId)>
<ProgId("DataPickup.SelectedFeaturesExportCmd")>
Public NotInheritable Class SelectedFeaturesExportCmd
    Inherits BaseCommand

    ''' <summary>
    ''' ComClass and COM registration both publish the class under this GUID.
    ''' </summary>
    Public Const ClassId As String = "58d26177-b417-4e13-a86a-039febfb2ebb"
    Public Const InterfaceId As String = "2bcd0151-a2c5-43f3-9991-143a24fa6954"
    Public Const EventsId As String = "7bb92f85-4028-4e0e-bb28-bf2ce7175bc8"

    ''' <summary>
    ''' Created on the first OnCreate and reused after that. OnClick dereferences it, so a click
    ''' before OnCreate throws NullReferenceException.
    ''' </summary>
    Private m_hookHelper As IHookHelper = Nothing
    ''' <summary>
    ''' Only the one-argument constructor sets this, and OnClick reads the map from the hook
    ''' instead.
    ''' </summary>
    Private m_pMap As IMap

#Region "COM 注册函数"
    <ComVisible(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces come out as literal braces, so this class's GUID gives
        ' HKEY_CLASSES_ROOT\CLSID\{58d26177-b417-4e13-a86a-039febfb2ebb}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key that registration wrote, so the category entry is removed from where
        ' it was added.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        m_category = ""
        m_caption = ""
        m_message = ""
        m_toolTip = ""
        m_name = "输出选择对象到文件"

        Try
            ' The bitmap is an embedded resource named after the class, here
            ' SelectedFeaturesExportCmd.bmp, looked up beside this type. A missing resource is
            ' only traced, so m_bitmap stays unset while construction still succeeds.
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Sub New(ByVal pmap As IMap)
        m_category = ""
        m_caption = ""
        m_message = ""
        m_toolTip = ""
        m_name = "输出选择对象到文件"

        Try
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

        m_pMap = pmap

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Repeated OnCreate calls keep one helper and only rebind its hook. A Nothing hook leaves
        ' any earlier hook in place.
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelper
        End If

        If Not hook Is Nothing Then
            m_hookHelper.Hook = hook
        End If
    End Sub

    Public Overrides Sub OnClick()

        Dim pMap As IMap
        Dim frmSelectedObjectTemp As frmSelectedObjectClip

        ' The hook's focus map is read at click time, so the selection check uses whichever map is
        ' active then.
        pMap = m_hookHelper.FocusMap

        '-------判断是否有选择要素
        If pMap.SelectionCount = 0 Then
            MsgBox("没有被选中的要素，请先选择要素。", MsgBoxStyle.Information, "提示")
            Exit Sub
        End If

        ' The dialog gets the map whose selection was just checked, so it also works after the
        ' parameterless New, which leaves m_pMap Nothing.
        frmSelectedObjectTemp = New frmSelectedObjectClip(pMap)
        ' ShowDialog blocks until the form closes, and Dispose then releases it. If ShowDialog
        ' throws, Dispose is never reached.
        frmSelectedObjectTemp.ShowDialog()
        frmSelectedObjectTemp.Dispose()

    End Sub

End Class
