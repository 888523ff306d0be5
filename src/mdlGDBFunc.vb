' Opens a personal geodatabase by file path and creates it first when the file does not exist.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports System.IO

Module mdlGDBFunc

    Public Function OpenWorkspace(strFilename As String) As IFeatureWorkspace
        Dim pWS As IFeatureWorkspace
        Try
            pWS = Nothing
            Dim pWorkspaceFactory As IWorkspaceFactory
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactoryClass
            Dim pBaseWS As IWorkspace
            Dim pWorkspaceName As IWorkspaceName
            Dim pSDEName As String
            Dim pSDEPath As String
            ' Create receives the parent folder and the bare file name; for data\site.mdb these
            ' are data and site.
            pSDEPath = My.Computer.FileSystem.GetParentPath(strFilename)
            pSDEName = Path.GetFileNameWithoutExtension(strFilename)
            If (File.Exists(strFilename) = True) Then
                pBaseWS = pWorkspaceFactory.OpenFromFile(strFilename, 0)
                pWS = pBaseWS
            Else
                pWorkspaceName = pWorkspaceFactory.Create(pSDEPath, pSDEName, Nothing, 0)
                Dim pName As IName
                pName = pWorkspaceName
                pWS = pName.Open
                '释放对象
                pWorkspaceName = Nothing
                pName = Nothing
            End If
            pWorkspaceFactory = Nothing
        Catch ex As Exception
            ' Any failure, whether opening or creating, yields Nothing rather than an exception.
            pWS = Nothing
        End Try
        Return pWS

    End Function

End Module
