' Stand-in for ArcMap, the program that loads this plug-in: it loads layers into a map, selects
' features, creates one command with the map, hands in the system database, hooks the command to a
' map control and clicks it (or, for a tool, presses the mouse on the map, where the rubber bands
' find the user's track).
Imports System.Reflection
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Public Module ArcMapHost

    ''' <summary>A map of image layers under shapefile layers; the first shapefile gives the spatial reference.</summary>
    Public Function LoadMap(ByVal layers As IEnumerable(Of String), ByVal rasters As IEnumerable(Of String)) As Map
        Dim map As New Map()
        For Each img In rasters
            Dim layer As New RasterLayer()
            layer.CreateFromFilePath(IO.Path.GetFullPath(img))
            map.AddLayer(layer)
        Next
        For Each shp In layers
            Dim ws = CType(New ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(IO.Path.GetFullPath(shp)), 0), IFeatureWorkspace)
            Dim fc = ws.OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(shp))
            If shp Is layers.First() Then map.SpatialReference = CType(fc, IGeoDataset).SpatialReference
            map.AddLayer(New FeatureLayer() With {.FeatureClass = fc})
        Next
        Return map
    End Function

    ''' <summary>Selects the features of a layer (named by its file) that pass a where clause.</summary>
    Public Function SelectFeatures(ByVal map As IMap, ByVal layerFile As String, ByVal where As String) As IFeatureLayer
        Dim name = IO.Path.GetFileNameWithoutExtension(layerFile)
        For i = 0 To map.LayerCount - 1
            If TypeOf map.Layer(i) Is IFeatureLayer AndAlso String.Equals(map.Layer(i).Name, name, StringComparison.OrdinalIgnoreCase) Then
                CType(map.Layer(i), IFeatureSelection).SelectFeatures(New QueryFilter() With {.WhereClause = where}, esriSelectionResultEnum.esriSelectionResultNew, False)
                Return CType(map.Layer(i), IFeatureLayer)
            End If
        Next
        Throw New ArgumentException("No layer " & layerFile)
    End Function

    ''' <summary>The geographic system of the map's spatial reference.</summary>
    Public Function GeographicOf(ByVal sr As ISpatialReference) As ISpatialReference
        If TypeOf sr Is IProjectedCoordinateSystem Then Return CType(sr, IProjectedCoordinateSystem).GeographicCoordinateSystem
        Return sr
    End Function

    ''' <summary>Creates a command by class name through its public constructor that takes the map.</summary>
    Public Function CreateCommand(ByVal className As String, ByVal map As IMap, Optional ByVal selectLayer As ILayer = Nothing) As ICommand
        Dim t = GetType(DataPickup.clsOutputRasterByRect).Assembly.GetType(className, True, True)
        Dim ctor = t.GetConstructors().Where(Function(c) c.GetParameters().Any(Function(p) p.ParameterType Is GetType(IMap))).
                      OrderByDescending(Function(c) c.GetParameters().Length).First()
        Dim args = ctor.GetParameters().Select(Function(p) HandIn(p.ParameterType, map)).ToArray()
        Dim cmd = CType(ctor.Invoke(args), ICommand)
        Dim prop = t.GetProperty("SelectLayer")
        If prop IsNot Nothing Then prop.SetValue(cmd, If(selectLayer, map.Layer(0)), Nothing)
        Return cmd
    End Function

    Private Function HandIn(ByVal type As Type, ByVal map As IMap) As Object
        If type Is GetType(IMap) Then Return map
        If type Is GetType(ISpatialReference) Then Return GeographicOf(map.SpatialReference)
        If type Is GetType(ISimpleFillSymbol) Then Return New SimpleFillSymbol()
        Throw New ArgumentException("The host has nothing to hand in for " & type.Name)
    End Function

    ''' <summary>Hooks the command to a map control, then clicks it, or presses a tool on the track's first point.</summary>
    Public Sub Run(ByVal cmd As ICommand, ByVal map As Map, ByVal track As IEnumerable(Of IPoint))
        ConnectSystemDatabase()
        Dim screen = CType(CType(map, IActiveView).ScreenDisplay, ScreenDisplay)
        screen.Track = track.ToList()
        Dim hook As New MapControl(map)
        cmd.OnCreate(hook)
        If TypeOf cmd Is ITool Then
            Dim x = 0, y = 0
            If screen.Track.Count > 0 Then screen.DisplayTransformation.FromMapPoint(screen.Track(0), x, y)
            CType(cmd, ITool).OnMouseDown(1, 0, x, y)
            CType(cmd, ITool).OnMouseUp(1, 0, x, y)
        Else
            cmd.OnClick()
        End If
    End Sub

    ''' <summary>Opens the system database, the SQLite file that DATAPICKUP_SYSTEM_DB names (else
    ''' datapickup-system.db in the temp directory), makes tbUpdateFeatures when it is missing, and
    ''' hands the plug-in the connection, a command on it and the user, for update mode.</summary>
    Public Sub ConnectSystemDatabase()
        Dim file = Environment.GetEnvironmentVariable("DATAPICKUP_SYSTEM_DB")
        If String.IsNullOrEmpty(file) Then file = IO.Path.Combine(IO.Path.GetTempPath(), "datapickup-system.db")
        Dim conn As New ADODB.Connection()
        conn.Open("Data Source=" & file)
        conn.Execute("create table if not exists tbUpdateFeatures(objectid integer, tableid integer, UserID integer, ProjectName text)")
        DataPickup.Utilities.gDBConnect = conn
        DataPickup.Utilities.gcmdSQL = New ADODB.Command() With {.ActiveConnection = conn}
        DataPickup.Utilities.gUserID = 1
    End Sub

    ''' <summary>"x1,y1 x2,y2 ..." as map points.</summary>
    Public Function ParseTrack(ByVal text As String) As List(Of IPoint)
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Return text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(xy)
                                                                                    Dim p = xy.Split(","c)
                                                                                    Return CType(New Point(Double.Parse(p(0), inv), Double.Parse(p(1), inv)), IPoint)
                                                                                End Function).ToList()
    End Function
End Module
