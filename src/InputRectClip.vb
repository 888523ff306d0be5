' Adds a COM-registered map command that opens the frmDrawObjectClip dialog for the map given at
' construction. Registration lists the class only in the controls command category. OnCreate just
' attaches the hook to a hook helper and never checks for an active view or changes m_enabled.
' OnClick initialises the form with m_pMap and three fixed arguments and shows it modally only if
' that succeeds.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
''' <summary>
''' ComClass binds the COM identity to the GUID constants below, and ProgId is the name COM clients
''' use to create it.
''' </summary>
<ComClass(InputRectClip.ClassId, InputRectClip.InterfaceId, InputRectClip.EventsId), _
 ProgId("DataPickup.InputRectClip")> _
Public NotInheritable Class InputRectClip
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
        ' The doubled braces give a literal {guid} in the key, such as
        ' HKEY_CLASSES_ROOT\CLSID\{5e395b4d-...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Only the controls command category is registered here, so the class is not listed among
        ' ArcMap commands.
        ControlsCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' This must mirror the registration: same key, same single category.
        ControlsCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' These GUIDs fix the COM identity, and changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "5e395b4d-c8f1-412c-8bf9-6a38b9d574c3"
    Public Const InterfaceId As String = "e6744847-0ee0-45fb-ac29-8b17d2451bbc"
    Public Const EventsId As String = "75a1ea8a-4a31-484c-b8e4-596d074fffec"

    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' Set only by the IMap constructor; the parameterless constructor leaves it Nothing.
    ''' </summary>
    Private m_pMap As IMap
    Public Sub New()
        MyBase.New()
        m_category = ""  'localizable text
        m_caption = ""  'localizable text
        m_message = ""  'localizable text
        m_toolTip = ""  'localizable text
        m_name = "按输入矩形范围裁切" 'unique id, non-localizable

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            ' The icon is loaded from an embedded resource named "InputRectClip.bmp". A failure is
            ' only traced.
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub


    Public Sub New(ByVal pmap As ESRI.ArcGIS.Carto.IMap)
        MyBase.New()
        m_category = ""  'localizable text
        m_caption = ""  'localizable text
        m_message = ""  'localizable text
        m_toolTip = ""  'localizable text
        m_name = "按输入矩形范围裁切" 'unique id, non-localizable

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

        ' The map is stored after the bitmap try block, so it is kept whether or not the bitmap
        ' loads.
        m_pMap = pmap
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass
        End If

        If Not hook Is Nothing Then
            ' Any exception from setting the hook is not caught here.
            m_hookHelper.Hook = hook

        End If

    End Sub

    Public Overrides Sub OnClick()
        Dim pfrmClipobj As New frmDrawObjectClip
        ' The dialog is shown only if InitForm returns True. The form is disposed whether or not
        ' it was shown.
        If pfrmClipobj.InitForm(m_pMap, Nothing, Nothing, False) = True Then
            pfrmClipobj.ShowDialog()
        End If
        pfrmClipobj.Dispose()
    End Sub

End Class
