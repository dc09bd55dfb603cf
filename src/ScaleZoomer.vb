' Snaps the focus map's scale to the nearest of a fixed ladder of standard scales and, when the
' page layout is the active view, updates every scale bar and scale text element to match.
' ZoomToScale reads the current scale, picks a target scale and a unit code from a chain of
' ranges, and assigns the new scale only if it differs. It then walks the layout's graphics,
' setting scale bar divisions from the chosen scale and unit, and setting scale text units. Any
' exception is caught and reported in a message box.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms

Public Class ScaleZoomer
    Implements IZoomToScale

    Sub New()
    End Sub

    ''' <summary>
    ''' The branch chain is ordered from largest to smallest scale, and each range is closed at the
    ''' top and open at the bottom. A value inside a range maps to that range's target even when the
    ''' target is slightly smaller, so 950450 becomes 950400. A scale of zero or below matches no
    ''' branch, which leaves Mapscale unchanged and unit at 0.
    ''' </summary>
    Public Sub ZoomToScale(ByVal pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument) Implements IZoomToScale.ZoomToScale
        Dim docMap As IMap
        Dim Mapscale As Double
        Dim unit As Single
        Try
            docMap = pMxDoc.FocusMap
            Mapscale = docMap.MapScale
            Dim initialScale As Double

            ' Saved so the map is only rescaled when the chosen target actually differs from the
            ' current scale.
            initialScale = docMap.MapScale
            ' Targets paired with unit 5 get a scale bar division divided by both 12 and 5280
            ' below, while targets paired with unit 3 are divided by 12 only.
            If Mapscale > 1206000 Then
                Mapscale = 1267200
                unit = 5

            ElseIf Mapscale <= 1206000 And Mapscale > 960000 Then
                Mapscale = 1200000
                unit = 3

            ElseIf Mapscale <= 960000 And Mapscale > 950500 Then
                Mapscale = 960000
                unit = 3

            ElseIf Mapscale <= 950500 And Mapscale > 760320 Then
                Mapscale = 950400
                unit = 5

            ElseIf Mapscale <= 760320 And Mapscale > 720000 Then
                Mapscale = 760320
                unit = 5

            ElseIf Mapscale <= 720000 And Mapscale > 634000 Then
                Mapscale = 720000
                unit = 3

            ElseIf Mapscale <= 634000 And Mapscale > 600000 Then
                Mapscale = 633600
                unit = 5

            ElseIf Mapscale <= 600000 And Mapscale > 507000 Then
                Mapscale = 600000
                unit = 3

            ElseIf Mapscale <= 507000 And Mapscale > 480000 Then
                Mapscale = 506880
                unit = 5

            ElseIf Mapscale <= 480000 And Mapscale > 380300 Then
                Mapscale = 480000
                unit = 3

            ElseIf Mapscale <= 380300 And Mapscale > 360000 Then
                Mapscale = 380160
                unit = 5

            ElseIf Mapscale <= 360000 And Mapscale > 317000 Then
                Mapscale = 360000
                unit = 3

            ElseIf Mapscale <= 317000 And Mapscale > 253500 Then
                Mapscale = 316800
                unit = 5

            ElseIf Mapscale <= 253500 And Mapscale > 240000 Then
                Mapscale = 253440
                unit = 5

            ElseIf Mapscale <= 240000 And Mapscale > 190200 Then
                Mapscale = 240000
                unit = 3

            ElseIf Mapscale <= 190200 And Mapscale > 127000 Then
                Mapscale = 190080
                unit = 5

            ElseIf Mapscale <= 127000 And Mapscale > 120000 Then
                Mapscale = 126720
                unit = 5

            ElseIf Mapscale <= 120000 And Mapscale > 96000 Then
                Mapscale = 120000
                unit = 3

            ElseIf Mapscale <= 96000 And Mapscale > 72100 Then
                Mapscale = 96000
                unit = 3

            ElseIf Mapscale <= 72100 And Mapscale > 63500 Then
                Mapscale = 72000
                unit = 3

            ElseIf Mapscale <= 63500 And Mapscale > 60000 Then
                Mapscale = 63360
                unit = 5

            ElseIf Mapscale <= 60000 And Mapscale > 48000 Then
                Mapscale = 60000
                unit = 3

            ElseIf Mapscale <= 48000 And Mapscale > 36500 Then
                Mapscale = 48000
                unit = 3

            ElseIf Mapscale <= 36500 And Mapscale > 24000 Then
                Mapscale = 36000
                unit = 3

            ElseIf Mapscale <= 24000 And Mapscale > 18000 Then
                Mapscale = 24000
                unit = 3

            ElseIf Mapscale <= 18000 And Mapscale > 12200 Then
                Mapscale = 18000
                unit = 3

            ElseIf Mapscale <= 12200 And Mapscale > 9700 Then
                Mapscale = 12000
                unit = 3

            ElseIf Mapscale <= 9700 And Mapscale > 7300 Then
                Mapscale = 9600
                unit = 3

            ElseIf Mapscale <= 7300 And Mapscale > 6100 Then
                Mapscale = 7200
                unit = 3

            ElseIf Mapscale <= 6100 And Mapscale > 4900 Then
                Mapscale = 6000
                unit = 3

            ElseIf Mapscale <= 4900 And Mapscale > 3700 Then
                Mapscale = 4800
                unit = 3

            ElseIf Mapscale <= 3700 And Mapscale > 2500 Then
                Mapscale = 3600
                unit = 3

            ElseIf Mapscale <= 2500 And Mapscale > 1300 Then
                Mapscale = 2400
                unit = 3

            ElseIf Mapscale <= 1300 And Mapscale > 1000 Then
                Mapscale = 1200
                unit = 3

            ElseIf Mapscale <= 1000 And Mapscale > 780 Then
                Mapscale = 960
                unit = 3

            ElseIf Mapscale <= 780 And Mapscale > 640 Then
                Mapscale = 720
                unit = 3

            ElseIf Mapscale <= 640 And Mapscale > 520 Then
                Mapscale = 600
                unit = 3

            ElseIf Mapscale <= 520 And Mapscale > 400 Then
                Mapscale = 480
                unit = 3

            ElseIf Mapscale <= 400 And Mapscale > 280 Then
                Mapscale = 360
                unit = 3

            ElseIf Mapscale <= 280 And Mapscale > 0 Then
                Mapscale = 240
                unit = 3

            End If
            ' Comparing against the saved scale avoids assigning a scale the map already has, for
            ' example when the view already sits on a ladder value such as 24000.
            If Not Mapscale = initialScale Then
                docMap.MapScale = Mapscale
            End If
            ' Surround elements only exist on the page layout, so in data view only the scale
            ' itself changes.
            If pMxDoc.ActiveView Is pMxDoc.PageLayout Then    'check for page layout 
                Dim pGraphCont As IGraphicsContainer
                pGraphCont = pMxDoc.PageLayout
                ' Reset rewinds the container's enumeration so Next starts from the first element.
                pGraphCont.Reset()
                Dim pElem As IElement
                Dim pSu As IMapSurround
                Dim pFrame As IMapSurroundFrame
                Dim pScaleBar As IScaleBar
                Dim pScaleText As IScaleText
                pElem = pGraphCont.Next   'get back through the graphics 
                While Not pElem Is Nothing
                    ' Only map surround frames are inspected; other graphics are skipped.
                    If TypeOf pElem Is IMapSurroundFrame Then
                        pFrame = pElem
                        pSu = pFrame.MapSurround
                        If TypeOf pSu Is IScaleBar Then
                            pScaleBar = pSu
                            ' For unit 5 the division is Mapscale / 12 / 5280, so 1267200 gives 20
                            ' and 633600 gives 10. The bar is only touched when its current
                            ' division differs from that value.
                            If unit = 5 Then
                                If pScaleBar.Division <> (Mapscale / 12 / 5280) Then
                                    pScaleBar.Refresh()
                                    pScaleBar.Units = CInt(unit)
                                    ' The division is assigned while the resize hint is fixed,
                                    ' then the hint is switched back to automatic division. This
                                    ' order must stay the same.
                                    pScaleBar.ResizeHint = esriScaleBarResizeHint.esriScaleBarFixed
                                    pScaleBar.Division = Mapscale / 12 / 5280
                                    pScaleBar.ResizeHint = esriScaleBarResizeHint.esriScaleBarAutoDivision
                                End If
                            Else
                                ' For unit 3 the division is Mapscale / 12, so 24000 gives 2000.
                                ' If no range matched, unit is 0, and this branch still runs with
                                ' the unchanged scale.
                                If pScaleBar.Division <> (Mapscale / 12) Then
                                    pScaleBar.Refresh()
                                    pScaleBar.Units = CInt(unit)
                                    pScaleBar.ResizeHint = esriScaleBarResizeHint.esriScaleBarFixed
                                    pScaleBar.Division = Mapscale / 12
                                    pScaleBar.ResizeHint = esriScaleBarResizeHint.esriScaleBarAutoDivision
                                End If
                            End If
                        ElseIf TypeOf pSu Is IScaleText Then
                            pScaleText = pSu
                            ' Scale text only receives the unit code. The scale itself comes from
                            ' the map that was just rescaled.
                            pScaleText.MapUnits = CInt(unit)
                        End If
                    End If
                    pElem = pGraphCont.Next
                End While

                ' Only the last interface reference held in each variable is released here, after
                ' the loop ends.
                If Not pScaleText Is Nothing Then Marshal.ReleaseComObject(pScaleText)
                If Not pScaleBar Is Nothing Then Marshal.ReleaseComObject(pScaleBar)
                If Not pFrame Is Nothing Then Marshal.ReleaseComObject(pFrame)
                If Not pSu Is Nothing Then Marshal.ReleaseComObject(pSu)
                If Not pGraphCont Is Nothing Then Marshal.ReleaseComObject(pGraphCont)
            End If
            If Not docMap Is Nothing Then Marshal.ReleaseComObject(docMap)
        Catch ex As Exception
            MessageBox.Show("Error Zooming to Scale - Exception = " & ex.ToString)
        End Try
    End Sub
End Class
