' Plain records of public strings: one maps a feature-class layer and code value to a DXF layer,
' colour and line type, and the other pairs a layer with a where clause.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports System.Data.OleDb

Public Class clsFC2DXF
    Public m_DXFLayerName As String
    Public m_DXFColorIndex As String
    Public m_DXFLineType As String
    Public m_FCLayerName As String
    Public m_CODEFieldName As String
    Public m_CODEValue As String
End Class

Public Class clsFeatureClassQueryDef
    Public m_LayerName As String
    Public m_WhereClause As String
End Class
