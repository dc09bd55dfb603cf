' Toolbar button that shows a frmSearchSegment form, bringing back an already open one instead of
' creating another. The button is enabled only while the ArcMap application object exists.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem.UID

Public Class SearchRoadSegment
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Try
            Dim searchForm As frmSearchSegment = Nothing
            Dim existingForm As Form
            ' With no open forms there is nothing to reuse, so a new form is created directly.
            If Application.OpenForms.Count = 0 Then
                Dim newSearchForm As New frmSearchSegment
                newSearchForm.Show()
            Else
                ' Each open frmSearchSegment is shown again; searchForm keeps the last match.
                For Each existingForm In Application.OpenForms
                    If TypeOf existingForm Is frmSearchSegment Then
                        searchForm = CType(existingForm, frmSearchSegment)
                        searchForm.Show()
                    End If
                Next

                ' A new form is created only when the loop found no existing instance.
                If IsNothing(searchForm) Then
                    Dim newSearchForm As New frmSearchSegment
                    newSearchForm.Show()
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("An error occurred: " & ex.Message)
        End Try

    End Sub

    Protected Overrides Sub OnUpdate()
        Enabled = My.ArcMap.Application IsNot Nothing
    End Sub

End Class
