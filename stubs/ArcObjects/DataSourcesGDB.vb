' Stand-in for ArcObjects (ESRI.ArcGIS.DataSourcesGDB): the file and personal geodatabase
' workspace factories, made by CreateObject from their ProgIDs. Both open a folder whose tables
' are kept as files (see Workspace).
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesGDB

    <ProgId("esriDataSourcesGDB.FileGDBWorkspaceFactory")>
    Public Class FileGDBWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal path As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(path)
        End Function
    End Class

    <ProgId("esriDataSourcesGDB.AccessWorkspaceFactory")>
    Public Class AccessWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal path As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(path)
        End Function
    End Class

End Namespace
