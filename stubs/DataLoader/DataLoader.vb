' Stand-in for DIST.DDP.DataLoader, the data-loading dialog: ShowFrame asks for shapefiles with an
' OpenFileDialog, and Reset/Next then give their layers.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase

Namespace DIST.DDP.DataLoader

    Public Interface IDataLoader
        Function ShowFrame() As Boolean
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Class DataLoader
        Implements IDataLoader

        Private ReadOnly m_layers As New List(Of ILayer)
        Private m_pos As Integer

        Public Function ShowFrame() As Boolean Implements IDataLoader.ShowFrame
            Using dlg As New System.Windows.Forms.OpenFileDialog() With {.Filter = "Shapefile(*.shp)|*.shp", .Multiselect = True, .Title = "加载数据"}
                If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
                m_layers.Clear()
                For Each shp In dlg.FileNames
                    Dim ws = CType(New ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(shp), 0), IFeatureWorkspace)
                    m_layers.Add(New FeatureLayer() With {.FeatureClass = ws.OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(shp))})
                Next
            End Using
            m_pos = 0
            Return True
        End Function

        Public Sub Reset() Implements IDataLoader.Reset
            m_pos = 0
        End Sub

        Public Function NextLayer() As ILayer Implements IDataLoader.Next
            If m_pos >= m_layers.Count Then Return Nothing
            m_pos += 1
            Return m_layers(m_pos - 1)
        End Function
    End Class

    Public Class DataLoaderClass
        Inherits DataLoader
    End Class

End Namespace
