' Registered through COM as an ArcGIS controls command that, when clicked, opens
' frmClip2SDEByOutRef as a modal dialog with the map and spatial reference stored at construction.
' The parameterless constructor leaves both of them Nothing, and the one-argument constructor
' leaves only the map Nothing. OnCreate binds the hook and sets the enabled flag, but OnClick
' reads only the two constructor fields.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

<ComClass(clsExportForBSPublish.ClassId, clsExportForBSPublish.InterfaceId, clsExportForBSPublish.EventsId), _
 ProgId("DataPickup.clsExportForBSPublish")> _
Public NotInheritable Class clsExportForBSPublish
	Inherits BaseCommand

#Region "COM GUIDs"
	Public Const ClassId As String = "e8f63620-fe3e-4d79-a05a-6f4ce6218c87"
	Public Const InterfaceId As String = "adee5037-1ee2-4968-9773-8dc4aff89bf7"
	Public Const EventsId As String = "f5a9951d-2b3e-4758-aa38-fad3c527279f"
#End Region

#Region "COM Registration Function(s)"
	''' <summary>
	''' Runs when the assembly is registered for COM, and UnregisterFunction runs on unregistration,
	''' so the class joins or leaves the controls-commands component category.
	''' </summary>
	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' The doubled braces are literal braces in String.Format, so the key reads
		' HKEY_CLASSES_ROOT\CLSID\{<type GUID>}.
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Unregister(regKey)
	End Sub
#End Region

	''' <summary>
	''' Set only by OnCreate, which resets it to Nothing when binding throws or there is no active
	''' view.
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
		m_name = "提取数据供发布系统使用"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"
			' Loads the icon embedded under the type's name, here clsExportForBSPublish.bmp; if it
			' is missing, the error is only traced and the command has no icon.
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
		m_name = "提取数据供发布系统使用"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
		Try
			' Both fields are assigned before the bitmap load, so a failed icon lookup in the same
			' Try cannot leave them unset.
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
		m_name = "提取数据供发布系统使用"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
		' Assigned outside the Try, so it is kept even when the bitmap is missing; m_pMap stays
		' Nothing and reaches the form that way.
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
		' A Nothing hook leaves m_enabled as it was instead of disabling the command.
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
				m_enabled = False
			Else
				m_enabled = True
			End If
		End If
	End Sub

    Public Overrides Sub OnClick()
		' A new form is created for each click; ShowDialog blocks until it closes and Dispose then
		' frees it, so no form state carries over between clicks.
		Dim pform As New frmClip2SDEByOutRef(m_pMap, m_pGCS)
		pform.ShowDialog()
		pform.Dispose()
        pform = Nothing
	End Sub

End Class
