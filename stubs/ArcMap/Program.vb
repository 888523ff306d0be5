' The start of the ArcMap stand-in:
' ArcMap.exe --layer a.shp --raster dem.tif --select "a.shp=TYPE = 2" --track "x1,y1 x2,y2" DataPickup.ExportByRectTool
Module Program

    Public Function Main(ByVal args As String()) As Integer
        Dim layers As New List(Of String), rasters As New List(Of String), selects As New List(Of String)
        Dim track = "", command = ""
        Dim i = 0
        Do While i < args.Length
            Select Case args(i)
                Case "--layer" : i += 1 : layers.Add(args(i))
                Case "--raster" : i += 1 : rasters.Add(args(i))
                Case "--select" : i += 1 : selects.Add(args(i))
                Case "--track" : i += 1 : track = args(i)
                Case Else : command = args(i)
            End Select
            i += 1
        Loop
        If command = "" Then
            Console.Error.WriteLine("usage: ArcMap.exe [--layer a.shp] [--raster dem.tif] [--select ""a.shp=WHERE""] [--track ""x,y x,y""] DataPickup.Command")
            Return 2
        End If
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim map = ArcMapHost.LoadMap(layers, rasters)
        Dim selectLayer As ESRI.ArcGIS.Carto.ILayer = Nothing
        For Each s In selects
            Dim k = s.IndexOf("="c)
            selectLayer = ArcMapHost.SelectFeatures(map, s.Substring(0, k), s.Substring(k + 1))
        Next
        Dim cmd = ArcMapHost.CreateCommand(If(command.Contains("."), command, "DataPickup." & command), map, selectLayer)
        ArcMapHost.Run(cmd, map, ArcMapHost.ParseTrack(track))
        Return 0
    End Function

End Module
