' Stand-in for DWGCORE_COMLib (a DWG writer COM library): it writes feature classes as ASCII DXF
' begun from a template DXF's header and tables (every section but its entities). Each class becomes
' R12 entities on a layer named after it: POINT, POLYLINE (a closed one per polygon ring) and TEXT
' for annotation. The file is written whole after every call, so it is complete without a close.
Imports System.Globalization
Imports System.Text
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NTS = NetTopologySuite.Geometries

Namespace DWGCORE_COMLib

    Public Interface IDwgWriter
        Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String)
        Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass)
        Property RWorkSpace As IWorkspace
        Property ExtendAttrTbManager As DXEXTENDATTRMANAGERLib.IDxExtendAttrTbManager
    End Interface

    Public Class DwgWriter
        Implements IDwgWriter

        Private m_file As String
        Private m_encoding As Encoding
        ' The template as group code and value lines, without its ENTITIES section and EOF.
        Private ReadOnly m_template As New List(Of String)
        Private m_entitiesAt As Integer
        Private ReadOnly m_entities As New List(Of String)
        ' New table entries (layers, application names) by table.
        Private ReadOnly m_entries As New Dictionary(Of String, List(Of String))
        Private ReadOnly m_names As New HashSet(Of String)

        Public Property RWorkSpace As IWorkspace Implements IDwgWriter.RWorkSpace
        Public Property ExtendAttrTbManager As DXEXTENDATTRMANAGERLib.IDxExtendAttrTbManager Implements IDwgWriter.ExtendAttrTbManager

        Public Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String) Implements IDwgWriter.PrepareWriteDwg
            Dim bytes = IO.File.ReadAllBytes(modelName)
            Dim page = System.Text.RegularExpressions.Regex.Match(Encoding.GetEncoding(28591).GetString(bytes), "\$DWGCODEPAGE\s+3\s+ANSI_(\d+)")
            m_encoding = Encoding.GetEncoding(If(page.Success, CInt(page.Groups(1).Value), 1252))
            Dim lines = m_encoding.GetString(bytes).Replace(vbCr, "").Split(ChrW(10))
            m_template.Clear() : m_entities.Clear() : m_entries.Clear() : m_names.Clear()
            m_entitiesAt = -1
            Dim i = 0
            Do While i + 1 < lines.Length AndAlso Not (lines(i).Trim() = "0" AndAlso lines(i + 1).Trim() = "EOF")
                If lines(i).Trim() = "0" AndAlso lines(i + 1).Trim() = "SECTION" AndAlso lines(i + 3).Trim() = "ENTITIES" Then
                    m_entitiesAt = m_template.Count
                    Do Until lines(i).Trim() = "0" AndAlso lines(i + 1).Trim() = "ENDSEC"
                        i += 2
                    Loop
                Else
                    m_template.AddRange({lines(i).Trim(), lines(i + 1)})
                End If
                i += 2
            Loop
            If m_entitiesAt < 0 Then m_entitiesAt = m_template.Count
            m_file = fileName
            Save()
        End Sub

        Public Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass) Implements IDwgWriter.FeatureClass2DwgFile
            Dim layer = CType(featureClass, IDataset).Name
            AddEntry("LAYER", layer, "62", "7", "6", "CONTINUOUS")
            Dim manager = TryCast(ExtendAttrTbManager, DXEXTENDATTRMANAGERLib.DxExtendAttrTbManager)
            If manager IsNot Nothing Then AddEntry("APPID", manager.AppName)
            Dim cursor = featureClass.Search(Nothing, False)
            Dim f = cursor.NextFeature()
            Do While f IsNot Nothing
                Dim xdata = If(manager Is Nothing, New List(Of String), manager.ExtendedData(f))
                Dim text = If(TypeOf f Is IAnnotationFeature, TryCast(CType(f, IAnnotationFeature).Annotation, ITextElement), Nothing)
                If text IsNot Nothing AndAlso CType(text, IElement).Geometry IsNot Nothing Then
                    Dim at = CType(text, IElement).Geometry.Envelope
                    Dim h = If(f.Shape Is Nothing, text.Symbol.Size, f.Shape.Envelope.Height)
                    Entity("TEXT", layer, xdata, "10", N(at.XMin), "20", N(at.YMin), "30", "0", "40", N(h), "1", text.Text)
                ElseIf f.Shape IsNot Nothing Then
                    WriteShape(NtsBridge.ToNts(f.Shape), layer, xdata)
                End If
                f = cursor.NextFeature()
            Loop
            Save()
        End Sub

        Private Sub WriteShape(ByVal g As NTS.Geometry, ByVal layer As String, ByVal xdata As List(Of String))
            If g.IsEmpty Then Return
            If TypeOf g Is NTS.Point Then
                Entity("POINT", layer, xdata, "10", N(g.Coordinate.X), "20", N(g.Coordinate.Y), "30", "0")
            ElseIf TypeOf g Is NTS.LineString Then
                WritePolyline(g.Coordinates, False, layer, xdata)
            ElseIf TypeOf g Is NTS.Polygon Then
                Dim p = CType(g, NTS.Polygon)
                For Each r In {p.Shell}.Concat(p.Holes)
                    WritePolyline(r.Coordinates.Take(r.NumPoints - 1), True, layer, xdata)
                Next
            Else
                For i = 0 To g.NumGeometries - 1
                    WriteShape(g.GetGeometryN(i), layer, xdata)
                Next
            End If
        End Sub

        Private Sub WritePolyline(ByVal points As IEnumerable(Of NTS.Coordinate), ByVal closed As Boolean, ByVal layer As String, ByVal xdata As List(Of String))
            Entity("POLYLINE", layer, xdata, "66", "1", "10", "0", "20", "0", "30", "0", "70", If(closed, "1", "0"))
            For Each c In points
                Entity("VERTEX", layer, Nothing, "10", N(c.X), "20", N(c.Y), "30", "0")
            Next
            Entity("SEQEND", layer, Nothing)
        End Sub

        Private Sub Entity(ByVal type As String, ByVal layer As String, ByVal xdata As List(Of String), ByVal ParamArray pairs As String())
            m_entities.AddRange({"0", type, "8", layer})
            m_entities.AddRange(pairs)
            If xdata IsNot Nothing Then m_entities.AddRange(xdata)
        End Sub

        Private Shared Function N(ByVal v As Double) As String
            Return v.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Private Sub AddEntry(ByVal table As String, ByVal name As String, ByVal ParamArray more As String())
            If Not m_names.Add(table & ":" & name) Then Return
            If Not m_entries.ContainsKey(table) Then m_entries(table) = New List(Of String)
            m_entries(table).AddRange({"0", table, "2", name, "70", "0"}.Concat(more))
        End Sub

        ''' <summary>Writes the template with the entities in the place of its own, and the new entries at the end of their tables.</summary>
        Private Sub Save()
            Dim lines As New List(Of String)(m_template)
            lines.InsertRange(m_entitiesAt, {"0", "SECTION", "2", "ENTITIES"}.Concat(m_entities).Concat({"0", "ENDSEC"}))
            For Each t In m_entries
                Dim at = 0
                Do While at + 3 < lines.Count AndAlso Not (lines(at + 1).Trim() = "TABLE" AndAlso lines(at + 3).Trim() = t.Key)
                    at += 2
                Loop
                Do While at + 1 < lines.Count AndAlso lines(at + 1).Trim() <> "ENDTAB"
                    at += 2
                Loop
                If at + 1 < lines.Count Then lines.InsertRange(at, t.Value)
            Next
            lines.AddRange({"0", "EOF"})
            Dim sb As New StringBuilder()
            For i = 0 To lines.Count - 1 Step 2
                sb.Append(lines(i).PadLeft(3)).Append(vbCrLf).Append(lines(i + 1)).Append(vbCrLf)
            Next
            IO.File.WriteAllText(m_file, sb.ToString(), m_encoding)
        End Sub
    End Class

    Public Class DwgWriterClass
        Inherits DwgWriter
    End Class

End Namespace

' Stand-in for DXEXTENDATTRMANAGERLib, the extended-attribute table manager handed to the DWG writer:
' it gives each feature's attributes as DXF extended data, under the name of the table it was set
' up from.
Namespace DXEXTENDATTRMANAGERLib

    Public Interface IDxExtendAttrTbManager
        Sub InitFromWorkspace(ByVal workspace As IWorkspace, ByVal table As Object)
    End Interface

    Public Class DxExtendAttrTbManager
        Implements IDxExtendAttrTbManager

        Friend AppName As String

        Public Sub InitFromWorkspace(ByVal workspace As IWorkspace, ByVal table As Object) Implements IDxExtendAttrTbManager.InitFromWorkspace
            AppName = CType(table, IDataset).Name
        End Sub

        ''' <summary>The feature's attributes as NAME=value strings (1000) under the application name (1001).</summary>
        Friend Function ExtendedData(ByVal f As IFeature) As List(Of String)
            Dim data As New List(Of String) From {"1001", AppName}
            For i = 0 To f.Fields.FieldCount - 1
                Dim field = f.Fields.Field(i)
                If field.Type = esriFieldType.esriFieldTypeGeometry OrElse field.Type = esriFieldType.esriFieldTypeBlob Then Continue For
                data.AddRange({"1000", field.Name & "=" & Convert.ToString(f.Value(i), CultureInfo.InvariantCulture)})
            Next
            Return data
        End Function
    End Class

    Public Class DxExtendAttrTbManagerClass
        Inherits DxExtendAttrTbManager
    End Class

End Namespace
