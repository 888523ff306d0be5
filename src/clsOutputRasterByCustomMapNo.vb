' Registered through COM as an ArcGIS controls command whose click opens
' frmOutputRasterByCustomMapNo modally, passing the map and spatial reference given to the
' constructor. The parameterless constructor passes Nothing for both of them, and the
' single-argument constructor passes Nothing for the map. OnCreate decides only whether the
' command is enabled; the form gets neither the hook nor the hook helper.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

<ComClass(clsOutputRasterByCustomMapNo.ClassId, clsOutputRasterByCustomMapNo.InterfaceId, clsOutputRasterByCustomMapNo.EventsId), _
 ProgId("DataPickup.clsOutputRasterByCustomMapNo")> _
Public NotInheritable Class clsOutputRasterByCustomMapNo
	Inherits BaseCommand

#Region "COM GUIDs"
	Public Const ClassId As String = "16daf61b-f764-41fe-8eb2-c96fffd3cbf5"
	Public Const InterfaceId As String = "3f11213a-bd4c-4089-8787-d4a6a02705b1"
	Public Const EventsId As String = "e7bcd28c-c7f4-427c-95a2-00e411b7f4f9"
#End Region

#Region "COM Registration Function(s)"
	''' <summary>
	''' Called during COM registration of the assembly, together with its unregister counterpart
	''' below, to add this class to the controls-commands category or remove it.
	''' </summary>
	<ComRegisterFunction()> _
	<ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction()> _
	<ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' With the type's GUID g, the format gives HKEY_CLASSES_ROOT\CLSID\{g}; each of {{ and }}
		' becomes a single literal brace.
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Unregister(regKey)
	End Sub
#End Region

	''' <summary>
	''' Holds the bound hook after OnCreate, or Nothing when binding failed or no active view
	''' exists.
	''' </summary>
	Private m_hookHelper As IHookHelper
	Private m_pGCS As ISpatialReference
	Private m_pMap As IMap

	Public Sub New()
		MyBase.New()
		m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
		m_name = "通过选择参考图幅结合表输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			' The resource name comes from the type name, clsOutputRasterByCustomMapNo.bmp; a
			' lookup failure is traced and swallowed.
			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub

	'需要设置2个参数，一个主map，一个地理坐标系
	Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
		MyBase.New()
		m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
		m_name = "通过选择参考图幅结合表输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
		Try
			' Stored before the bitmap load inside the same Try, so a missing icon does not drop
			' them.
			m_pMap = pmap
			m_pGCS = pGCS

			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try

	End Sub

	'只需要设置1个参数，一个地理坐标
	Public Sub New(ByVal pGCS As ISpatialReference)
		MyBase.New()
		m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
		m_name = "通过选择参考图幅结合表输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
		' Set before the Try, so a bitmap failure cannot skip it, while m_pMap keeps its default
		' of Nothing.
		m_pGCS = pGCS
		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		If m_hookHelper Is Nothing Then
			m_hookHelper = New HookHelperClass()
		End If
		' When hook is Nothing nothing is bound and m_enabled is left untouched.
		If Not hook Is Nothing Then
			Try
				m_hookHelper.Hook = hook
				' A hook without an active view counts as a failure, the same as an exception from
				' setting Hook, and the command is disabled.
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

    Public Overrides Sub OnClick()
        ' The form is shown modally, then disposed once it closes; every click builds a fresh one
        ' from the same two fields.
        Dim pform As New frmOutputRasterByCustomMapNo(m_pMap, m_pGCS)
        pform.ShowDialog()
        pform.Dispose()
        pform = Nothing
	End Sub

End Class
