''' <summary>
''' A COM-registered ArcGIS command whose click opens the frmCustomMapNoClip dialog modally and
''' passes it the map and spatial reference stored at construction. Those two values come only from
''' the two-argument constructor, so a host that creates the command through COM with the
''' parameterless constructor hands the dialog Nothing for both. OnCreate attaches the host hook to
''' a hook helper, and OnClick then creates, shows and disposes the form.
''' </summary>
<Runtime.InteropServices.ProgId("DataPickup.CustomMapNoClip"), _
  Microsoft.VisualBasic.ComClass("932c0efd-d5f5-4127-99ec-125d53a8a6fb", "e6a87565-f9bb-49b7-93ad-9e94be64f944", "0ac934c4-3e4e-4f44-b1f6-1f525abbceda")> _
Public NotInheritable Class CustomMapNoClip
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, with registerType set to this class.
    ''' ComVisible(False) keeps this helper off the class's COM interface.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False), _
    Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub


    ''' <summary>
    ''' Runs on COM unregistration and removes the category entry that RegisterFunction added.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False), _
     Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces emit literal braces, so a class GUID g becomes the key
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Only the ControlsCommands category is registered here; the export tools also register
        ' MxCommands.
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration, so unregistering removes exactly the entry that was
        ' added.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

#Region "Constants"
    ''' <summary>
    ''' Same GUIDs as the ComClass attribute above. Both places must change together.
    ''' </summary>
    Public Const ClassId As String = "932c0efd-d5f5-4127-99ec-125d53a8a6fb"
    Public Const InterfaceId As String = "e6a87565-f9bb-49b7-93ad-9e94be64f944"
    Public Const EventsId As String = "0ac934c4-3e4e-4f44-b1f6-1f525abbceda"

#End Region

#Region "Custom Members"

    Private m_hookHelper As ESRI.ArcGIS.Controls.IHookHelper
#End Region
    ''' <summary>
    ''' The map passed to the dialog; it is set only by the two-argument constructor.
    ''' </summary>
    Private m_pMap As ESRI.ArcGIS.Carto.IMap
    ''' <summary>
    ''' The spatial reference passed to the dialog together with the map; it is Nothing after the
    ''' parameterless constructor.
    ''' </summary>
    Private m_pGCS As ESRI.ArcGIS.Geometry.ISpatialReference

    ''' <summary>
    ''' The public parameterless constructor that ComClass needs for COM creation; it leaves m_pMap
    ''' and m_pGCS as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text
        MyBase.m_message = "" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按选择参考图幅结合表裁切" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        Try
            ' The icon is an embedded resource named after the class, here "CustomMapNoClip.bmp".
            ' A missing resource is only traced, so construction still succeeds without an icon.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' Used when code creates the command directly and can supply the map and coordinate system
    ''' that OnClick forwards.
    ''' </summary>
    Public Sub New(ByVal pmap As ESRI.ArcGIS.Carto.IMap, ByVal pGCS As ESRI.ArcGIS.Geometry.ISpatialReference)
        MyBase.New()

        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text
        MyBase.m_message = "" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按选择参考图幅结合表裁切" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New System.Drawing.Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
        m_pMap = pmap
        m_pGCS = pGCS
    End Sub

    ''' <summary>
    ''' Creates the hook helper only once, so repeated calls reuse it. A null hook is ignored, and
    ''' unlike the export tools this command never changes m_enabled.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New ESRI.ArcGIS.Controls.HookHelperClass
        End If

        If Not hook Is Nothing Then
            m_hookHelper.Hook = hook
        End If
    End Sub

    Public Overrides Sub OnClick()
        Dim pfrmCustomMapNoClip As New frmCustomMapNoClip(Me.m_pMap, Me.m_pGCS)
        ' ShowDialog blocks until the form closes. A form shown this way is not disposed on close,
        ' so the next line releases it.
        pfrmCustomMapNoClip.ShowDialog()
        pfrmCustomMapNoClip.Dispose()
    End Sub

End Class
