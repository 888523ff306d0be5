' A map command that collects the shapes of the selected features in visible feature layers of the
' focus map and opens the clip form with them, so data can be extracted by those shapes. OnCreate
' attaches a hook helper and enables the command only when the host offers an active view. OnClick
' reads the focus map from that helper, stops if nothing is selected, and otherwise walks each
' layer's selection set. Each shape is copied and projected into the map's spatial reference, and
' its object ID goes into a parallel collection at the same position. Both collections are then
' passed to the form. The registration routines add the class to the command categories of both
' the controls and the desktop application.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry

<ComClass(ExportBySelectFeaturesCmd.ClassId, ExportBySelectFeaturesCmd.InterfaceId, ExportBySelectFeaturesCmd.EventsId), ProgId("DataPickup.ExportBySelectFeaturesCmd")> _
Public NotInheritable Class ExportBySelectFeaturesCmd
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs define the command's COM identity; altering them detaches it from existing
    ''' registrations.
    ''' </summary>
    Public Const ClassId As String = "640902e2-3bf6-4a3b-a70d-d612f0a5fe03"
    Public Const InterfaceId As String = "9e89fb26-a26c-48f4-a30e-500e9e8affbd"
    Public Const EventsId As String = "89877d84-7990-4442-8077-2c9c24513878"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The escaped braces give the registry key HKEY_CLASSES_ROOT\CLSID\{GUID} for this class.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Register(regKey)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
        MxCommands.Unregister(regKey)


    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Filled in OnCreate and cleared when the hook fails or has no active view, which leaves the
    ''' command disabled.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' Set only by the one-argument constructor; OnClick works on the hook's focus map instead.
    ''' </summary>
    Private m_pMap As IMap
    Public Sub New()
        MyBase.New()

        MyBase.m_category = "" 'localizable text 
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text 
        MyBase.m_toolTip = "" 'localizable text 
        MyBase.m_name = "根据选择要素对象的图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            ' Only a bitmap is loaded, since a command has no cursor. A missing
            ' ExportBySelectFeaturesCmd.bmp is traced and otherwise ignored.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub
    Public Sub New(ByVal pmap As IMap)
        MyBase.New()

        MyBase.m_category = "" 'localizable text 
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text 
        MyBase.m_toolTip = "" 'localizable text 
        MyBase.m_name = "根据选择要素对象的图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

        m_pMap = pmap
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The helper is created once; if the hook throws or lacks an active view, it is cleared
        ' and the command is disabled.
        If Me.m_hookHelper Is Nothing Then Me.m_hookHelper = New HookHelperClass
        If Not hook Is Nothing Then

            Try
                m_hookHelper.Hook = hook
                If m_hookHelper.ActiveView Is Nothing Then
                    m_hookHelper = Nothing
                End If
            Catch
                m_hookHelper = Nothing
            End Try

            If m_hookHelper Is Nothing Then
                MyBase.m_enabled = False
            Else
                MyBase.m_enabled = True
            End If
        End If

    End Sub

    Public Overrides Sub OnClick()
        Try
            Dim pMap As IMap
            pMap = m_hookHelper.FocusMap
            ' SelectionCount covers the whole map, so a count of zero ends the command with a
            ' message before any layer is read.
            If (pMap.SelectionCount = 0) Then
                MsgBox("没有被选中的要素，请先选择要素。", MsgBoxStyle.Information, "提示")
                Return
            End If
            Dim pCol As New Collection
            Dim pColOid As New Collection
            For i As Integer = 0 To pMap.LayerCount - 1
                Dim pLayer As ILayer
                pLayer = pMap.Layer(i)
                ' Hidden layers and layers that are not feature layers contribute nothing, even if
                ' they hold a selection.
                If pLayer.Visible And TypeOf (pLayer) Is IFeatureLayer Then
                    Dim pFeature As IFeature
                    Dim pFeatureCursor As IFeatureCursor = Nothing
                    Dim pFeatureSelection As IFeatureSelection
                    ' The implicit conversion relies on feature layers also implementing
                    ' IFeatureSelection.
                    pFeatureSelection = pLayer
                    Dim pSelectionSet As ISelectionSet
                    pSelectionSet = pFeatureSelection.SelectionSet
                    ' A Nothing filter returns every selected feature, and False asks for a
                    ' non-recycling cursor, so each returned feature is a separate object.
                    pSelectionSet.Search(Nothing, False, pFeatureCursor)
                    If (Not pFeatureCursor Is Nothing) Then
                        pFeature = pFeatureCursor.NextFeature
                        While (Not pFeature Is Nothing)
                            Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
                            ' ShapeCopy gives an independent geometry, so the projection below
                            ' does not alter the stored feature's shape.
                            pGeom = pFeature.ShapeCopy
                            ' Projecting into the map's spatial reference puts shapes from layers
                            ' in different coordinate systems into one system for the form.
                            pGeom.Project(pMap.SpatialReference)
                            pCol.Add(pGeom)
                            ' The two collections are filled in step, so the nth ID belongs to the
                            ' nth geometry. IDs from different layers can repeat.
                            pColOid.Add(pFeature.OID)
                            pFeature = pFeatureCursor.NextFeature
                        End While
                    End If
                End If
            Next

            Dim newFrmClipByGeometry As New frmDrawObjectClip
            ' The form gets the focus map the selection was read from, which is set after either
            ' constructor.
            If newFrmClipByGeometry.InitForm(pMap, pCol, pColOid, False) Then
                newFrmClipByGeometry.ShowDialog()
            End If
            ' The form is disposed after the dialog closes, or right away when InitForm returns
            ' False.
            newFrmClipByGeometry.Dispose()

        Catch ex As Exception
            ' Any failure while reading the selection or running the form is reported in a message
            ' box.
            MsgBox("运行根据选择要素对象的图形(缓冲)提取数据时出错。" + "错误原因：" + ex.Message, MsgBoxStyle.Information, "提示")
        End Try

    End Sub

End Class
