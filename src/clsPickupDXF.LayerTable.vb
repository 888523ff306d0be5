' Writes the linetype, layer and text style tables of a DXF file as alternating group-code and
' value lines to file number 1, which must already be open for output. The linetype table holds
' one CONTINUOUS entry, the layer table holds layer 0 plus one layer for each entry of
' m_pDXFTemplete.m_pFC2DXFs, and the style table holds one STANDARD entry. Any error is shown in a
' message box and the method returns, leaving the lines already written in the file.
Imports ADODB
Imports LORSALIX.DDP.DataLoader

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF

Imports ESRI.ArcGIS.Output


Partial Public Class clsPickupDXF
    Public Sub Write_Layer_Information()
        Try
            ' Every DXF item is a pair of lines: a group code followed by its value; here 0 then
            ' TABLE opens a table and 2 names it.
            PrintLine(1, CStr(0))
            PrintLine(1, "TABLE")
            PrintLine(1, CStr(2))
            PrintLine(1, "LTYPE")

            PrintLine(1, CStr(70))
            PrintLine(1, "2")

            PrintLine(1, CStr(0))
            PrintLine(1, "LTYPE")

            PrintLine(1, CStr(2))
            PrintLine(1, "CONTINUOUS")

            PrintLine(1, CStr(70))
            PrintLine(1, CStr(0))

            PrintLine(1, CStr(3))
            PrintLine(1, "Solid line")

            ' Code 72 gives alignment 65 (the character A), code 73 gives zero dash elements, and
            ' code 40 gives a pattern length of zero, which together describe a solid linetype.
            PrintLine(1, CStr(72))
            PrintLine(1, CStr(65))

            PrintLine(1, CStr(73))
            PrintLine(1, CStr(0))

            PrintLine(1, CStr(40))
            PrintLine(1, CStr(0.0#))

            PrintLine(1, "0")
            PrintLine(1, "ENDTAB")
            PrintLine(1, CStr(0))

            PrintLine(1, "TABLE")
            PrintLine(1, CStr(2))
            PrintLine(1, "LAYER")

            PrintLine(1, CStr(70))
            PrintLine(1, "6")

            ' Layer 0 is written first, with colour 7 and linetype CONTINUOUS, ahead of the
            ' template's layers.
            PrintLine(1, CStr(0))
            PrintLine(1, "LAYER")
            PrintLine(1, CStr(2))
            PrintLine(1, "0")

            PrintLine(1, CStr(70))
            PrintLine(1, "0")


            PrintLine(1, CStr(62))
            PrintLine(1, "7")

            PrintLine(1, CStr(6))
            PrintLine(1, "CONTINUOUS")


            Dim idx As Long
            ' The collection is indexed from 1, so the loop runs up to and including Count; an
            ' empty collection writes only layer 0. Colour and linetype are written exactly as
            ' stored, so each linetype name should match one defined above, and CONTINUOUS is the
            ' only one.
            For idx = 1 To m_pDXFTemplete.m_pFC2DXFs.Count
                Dim pFC2DXF As clsFC2DXF
                pFC2DXF = m_pDXFTemplete.m_pFC2DXFs.Item(idx)
                PrintLine(1, CStr(0))
                PrintLine(1, "LAYER")

                PrintLine(1, CStr(2))
                PrintLine(1, pFC2DXF.m_DXFLayerName)

                PrintLine(1, CStr(70))
                PrintLine(1, "0")

                PrintLine(1, CStr(62))
                PrintLine(1, pFC2DXF.m_DXFColorIndex)

                PrintLine(1, CStr(6))
                PrintLine(1, pFC2DXF.m_DXFLineType)


            Next


            PrintLine(1, "0")
            PrintLine(1, "ENDTAB")

            PrintLine(1, CStr(0))
            PrintLine(1, "TABLE")

            PrintLine(1, CStr(2))
            PrintLine(1, "STYLE")

            PrintLine(1, CStr(70))
            PrintLine(1, "1")

            PrintLine(1, CStr(0))
            PrintLine(1, "STYLE")

            PrintLine(1, CStr(2))
            PrintLine(1, "STANDARD")

            PrintLine(1, CStr(70))
            PrintLine(1, "0")

            ' A fixed height of 0 lets each text entity set its own height; code 41 is the width
            ' factor, 50 the oblique angle and 42 the last height used.
            PrintLine(1, CStr(40))
            PrintLine(1, "0.0")


            PrintLine(1, CStr(41))
            PrintLine(1, "1.0")

            PrintLine(1, CStr(50))
            PrintLine(1, "0.0")

            PrintLine(1, CStr(71))
            PrintLine(1, "0")

            PrintLine(1, CStr(42))
            PrintLine(1, "0.2")

            ' Code 3 names the primary font file and code 4 the big font file.
            PrintLine(1, CStr(3))
            PrintLine(1, "txt.shx")

            PrintLine(1, CStr(4))
            PrintLine(1, "gbcbig.shx")

            PrintLine(1, CStr(0))

            PrintLine(1, "ENDTAB")

            'End of Write_Layer_Information---------------------------------------
        Catch ex As Exception
            MsgBox("Write_Layer_Information: " & ex.Message)
            Exit Sub
        End Try

    End Sub

End Class
