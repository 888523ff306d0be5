Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs

<ComClass(clsOutputRasterBySelectObject.ClassId, clsOutputRasterBySelectObject.InterfaceId, clsOutputRasterBySelectObject.EventsId), _
  ProgId("DataPickup.clsOutputRasterBySelectObject")> _
Public NotInheritable Class clsOutputRasterBySelectObject
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its com interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "ff81ef4c-9c46-45fc-87fd-5f5e42d43e5c" ' Class GUID
    Public Const InterfaceId As String = "7bfbfcf2-0347-42a3-9831-6719c2e6134c" ' Interface GUID
    Public Const EventsId As String = "1d3fd28f-8a3b-4a5e-be5e-7b1914fb6f12"  ' Event interface GUID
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
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces give literal braces, e.g.
        ' HKEY_CLASSES_ROOT\CLSID\{ff81ef4c-9c46-45fc-87fd-5f5e42d43e5c}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

#Region "class variable"
    Private m_hookHelper As ESRI.ArcGIS.Controls.IHookHelper
    Private m_pGCS As ISpatialReference
    Private m_pSelectedLayer As IFeatureLayer
    Private m_pMap As IMap
#End Region

#Region "class initialize"
    Public Sub New()
        MyBase.New()

        m_category = "" 'localize text 
        m_caption = ""  'localize text 
        m_message = ""  'localize text 
        m_toolTip = ""  'localize text 
        m_name = "" 'localize text 

        Try
            ' The bitmap is looked up as an embedded resource named after the type, e.g.
            ' "clsOutputRasterBySelectObject.bmp". A failure is only traced.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
        MyBase.New()

        m_category = "" 'localize text 
        m_caption = ""  'localize text 
        m_message = "This should work in ArcMap/MapControl/PageLayoutControl"        'localize text 
        m_toolTip = ""  'localize text 
        m_name = "根据选中对象范围输出栅格"              'localize text 

        Try
            ' The map and spatial reference are stored before the bitmap load, so a missing bitmap
            ' does not leave them unset. The parameterless constructor never sets them.
            m_pMap = pmap
            m_pGCS = pGCS
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
#End Region

#Region "class COM OverRide"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New ESRI.ArcGIS.Controls.HookHelperClass()
        End If

        ' A Nothing hook keeps whatever hook the helper already had.
        If Not hook Is Nothing Then
            m_hookHelper.Hook = hook
        End If
    End Sub
    ''' <summary>
    ''' This must be set before OnClick runs. Storing a layer that is not an IFeatureLayer fails on
    ''' this assignment.
    ''' </summary>
    Public WriteOnly Property SelectLayer() As ILayer
        Set(ByVal Value As ILayer)
            m_pSelectedLayer = Value
        End Set
    End Property
    Public Overrides Sub OnClick()

        If m_pSelectedLayer Is Nothing Then
            MessageBox.Show("请选中参考要素所在图层！", "提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        If TypeOf (m_pSelectedLayer) Is IFeatureLayer = False Then
            MessageBox.Show("请选中参考要素所在图层！", "提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim pFeatureSelection As IFeatureSelection
        ' The layer must also implement IFeatureSelection. Otherwise this implicit cast throws.
        pFeatureSelection = m_pSelectedLayer

        ' An empty selection stops here, so the dialog is never opened with an empty shape
        ' collection.
        If pFeatureSelection.SelectionSet.Count < 1 Then
            MessageBox.Show("当前图层没有选中的要素对象。 '" & m_pSelectedLayer.Name & "' ", "提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim pFeatureCursor As IFeatureCursor
        pFeatureCursor = Nothing
        ' A Nothing filter returns every selected feature. Passing False for recycling gives each
        ' row its own feature object, so the shapes kept in pCol are not overwritten by the next
        ' NextFeature call.
        pFeatureSelection.SelectionSet.Search(Nothing, False, pFeatureCursor)

        Dim lCount As Long
        ' The count is read before the selection is cleared, so the dialog gets the number of
        ' features selected when the command ran.
        lCount = pFeatureSelection.SelectionSet.Count

        Dim pCol As Collection
        Dim pFeature As IFeature
        pCol = New Collection
        pFeature = pFeatureCursor.NextFeature
        Do While Not pFeature Is Nothing
            pCol.Add(pFeature.Shape)
            pFeature = pFeatureCursor.NextFeature
        Loop

        ' The shapes are already copied into pCol at this point, so clearing the focus map's
        ' selection does not change what the dialog receives.
        m_hookHelper.FocusMap.ClearSelection()

        Dim pForm As frmOutputRasterBySelectedObject
        pForm = New frmOutputRasterBySelectedObject(m_pMap, lCount)
        pForm.Init(pCol)
        pForm.ShowDialog()
        pForm.Dispose()
        pForm = Nothing
    End Sub
#End Region

End Class
