' Stores the segment described on the form into the first Search Segment row and then frames the
' map on it. The submit handler calls SetMapLayerDisplay. That method filters the Search Road
' layer to the chosen route, looks up the X_Y_LINK of each limit's pair point, and writes all the
' limit attributes into the first Search Segment feature. It then reads that row back to check
' LOC_ERROR and runs Minimum Bounding Geometry on the layer to centre, rotate and scale the view.
' ReturnObjectfromResult opens the tool's output, and the whole path relies on form fields such as
' m_strRoute, m_strFull_Name and the pair-limit layers being set beforehand.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geoprocessing
Imports System.Runtime.InteropServices

Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

#Region "Public Functions"
    ''' <summary>
    ''' Every early exit only shows a message box and returns, and nothing is reported back to the
    ''' caller, so Button1_Click hides the form even when the segment could not be located.
    ''' </summary>
    Private Sub SetMapLayerDisplay()
        'Set Layers to the proper display 
        Dim maps As IMaps
        Dim pMap As IMap
        Dim pMapPrevious As IMap = Nothing
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing
        Dim intLayerIndex As Integer = -1

        Dim pFLSearchSegment As ESRI.ArcGIS.Carto.IFeatureLayer2 = Nothing

        Dim pFLDD2 As ESRI.ArcGIS.Carto.IFeatureLayerDefinition2

        Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter2
        Dim pFCursor As IFeatureCursor
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim strLimit1_X_Y_Link As String
        Dim pFLSearchLayer As ESRI.ArcGIS.Carto.IFeatureLayer2

        Dim strLimit2_X_Y_Link As String

        Dim pLine As ESRI.ArcGIS.Geometry.ICurve

        Dim pSearchFCursor As IFeatureCursor
        Dim strLOC_ERROR As String

        'GEOPROCESSING VARIABLES
        Dim pGeoProcessor As ESRI.ArcGIS.Geoprocessing.IGeoProcessor2
        Dim pGPResult As ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult2
        Dim pOutFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFCursor1 As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFeat1 As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pGeo1 As ESRI.ArcGIS.Geometry.IGeometry
        Dim pPoly1 As ESRI.ArcGIS.Geometry.IPolygon
        Dim pArea1 As ESRI.ArcGIS.Geometry.IArea
        Dim dblXCent1 As Double
        Dim dblYCent1 As Double
        Dim dblHoriz_Dist As Double
        Dim dblVert_Dist As Double
        Dim pPt As ESRI.ArcGIS.Geometry.IPoint
        Dim pExt As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pTransformation As ESRI.ArcGIS.Display.IDisplayTransformation
        Dim orientationvalue As Double
        Dim pZoomToScale As IZoomToScale
        Dim mxDocument As IMxDocument

        Dim dX1 As Double = 0
        Dim dY1 As Double = 0
        Dim dX2 As Double = 0
        Dim dY2 As Double = 0

        'Build rectangle
        maps = My.ArcMap.Document.Maps
        ' pActiveView and pMapPrevious end on the last map of the document, and pFLSearchSegment
        ' keeps the last Search Segment layer found, so the zoom and rotation below act on that
        ' last map.
        For X As Integer = 0 To maps.Count - 1
            pMap = maps.Item(X)
            pMapPrevious = pMap
            pActiveView = pMap

            intLayerIndex = GetIndexNumberFromLayerName(pActiveView, "Search Road")
            If intLayerIndex > -1 Then
                pFLSearchLayer = GetFeatureLayerFromLayerIndexNumber(pActiveView, intLayerIndex)
                pFLDD2 = pFLSearchLayer
                ' Limits the Search Road layer to the current route; single quotes are doubled so
                ' a route such as A'B stays one SQL string literal.
                pFLDD2.DefinitionExpression = fldRoute & " = '" & Replace(m_strRoute, "'", "''") & "'"
            End If

            intLayerIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")
            If intLayerIndex > -1 Then
                pFLSearchSegment = GetFeatureLayerFromLayerIndexNumber(pActiveView, intLayerIndex)
            End If

        Next
        ' PopulateForm builds no Search Segment layer on a workspace that is neither a file nor a
        ' personal geodatabase, and then there is no row to store the segment in.
        If pFLSearchSegment Is Nothing Then
            MsgBox("No Search Segment layer!  The workspace must be a file or personal geodatabase.")
            Exit Sub
        End If

        'Limit1 Point information
        pQueryFilter = New QueryFilterClass
        ' Matches the first limit's pair point by its pair name, written as {full name}{cross
        ' street}, on the same route and within 0.0001 of the pair measure. The cross street is
        ' the combo text before the first '(' with spaces trimmed, so 'Elm St (N)' gives 'Elm St'.
        ' A measure of 1250.5 gives the bounds 1250.4999 and 1250.5001.
        pQueryFilter.WhereClause = fldPair_Names & " = '{" & Replace(m_strFull_Name, "'", "''") & "}{" &
         Replace(Trim(cboCrossStreet1.Text.Split(CChar("("))(0)), "'", "''") & "}' AND " &
         fldRID & " = '" & Replace(m_strRoute, "'", "''") & "' AND " &
         fldMeasure & " >= " & (Convert.ToDouble(nbxPairMeasure1Feet.Value) - 0.0001).ToString("0.0000") & " AND " &
         fldMeasure & " <= " & (Convert.ToDouble(nbxPairMeasure1Feet.Value) + 0.0001).ToString("0.0000")

        pFCursor = m_FLPairLimit1.Search(pQueryFilter, False)


        pFeature = pFCursor.NextFeature
        strLimit1_X_Y_Link = ""
        ' With no matching point the link stays empty, so the LIMIT1_X_Y values written below
        ' start directly with the brace-wrapped names.
        If Not pFeature Is Nothing Then
            strLimit1_X_Y_Link = pFeature.Value(pFCursor.FindField("X_Y_LINK"))
        End If
        ' Releases the COM cursor at once instead of leaving it to garbage collection; each cursor
        ' opened in this method is released the same way.
        Marshal.ReleaseComObject(pFCursor)

        'Limit2 Point information
        pQueryFilter.WhereClause = fldPair_Names & " = '{" & Replace(m_strFull_Name, "'", "''") & "}{" &
     Replace(Trim(cboCrossStreet2.Text.Split(CChar("("))(0)), "'", "''") & "}' AND " &
     fldRID & " = '" & Replace(m_strRoute, "'", "''") & "' AND " &
     fldMeasure & " >= " & (Convert.ToDouble(nbxPairMeasure2Feet.Value) - 0.0001).ToString("0.0000") & " AND " &
     fldMeasure & " <= " & (Convert.ToDouble(nbxPairMeasure2Feet.Value) + 0.0001).ToString("0.0000")
        pFCursor = m_FLPairLimit1.Search(pQueryFilter, False)
        Marshal.ReleaseComObject(pFCursor)
        ' The second limit's point is read from m_FLPairLimit2 with a filter of the same shape,
        ' built from cboCrossStreet2 and the second pair measure.
        pFCursor = m_FLPairLimit2.Search(pQueryFilter, False)


        pFeature = pFCursor.NextFeature
        strLimit2_X_Y_Link = ""
        If Not pFeature Is Nothing Then
            strLimit2_X_Y_Link = pFeature.Value(pFCursor.FindField("X_Y_LINK"))
        End If
        Marshal.ReleaseComObject(pFCursor)

        'Get Line Geometry
        pLine = Nothing
        ' An update cursor with no filter, so only the first feature returned is edited; if the
        ' class has no rows nothing is written, and the read-back below reports invalid data.
        pSearchFCursor = pFLSearchSegment.FeatureClass.Update(Nothing, False)
        pFeature = pSearchFCursor.NextFeature
        If Not pFeature Is Nothing Then
            ' The route goes into the route field and into both limit route fields, so both limits
            ' are recorded on the same route.
            pFeature.Value(pSearchFCursor.FindField(fldRID)) = m_strRoute
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_" & fldRID)) = m_strRoute
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_" & fldRID)) = m_strRoute

            pFeature.Value(pSearchFCursor.FindField(fldFull_Name)) = m_strFull_Name
            pFeature.Value(pSearchFCursor.FindField("STREET_NAME")) = m_strFull_Name
            pFeature.Value(pSearchFCursor.FindField(fldArea_Plan_Abbreviation)) = m_strArea_Plan_Abbreviation

            ' The limit measures stored here are the offset values, while the pair measures used
            ' in the queries above go into the PAIR_MEASURE fields.
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_MEASURE")) = nbxOffsetMeasure1Feet.Value
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_MEASURE")) = nbxOffsetMeasure2Feet.Value

            pFeature.Value(pSearchFCursor.FindField("LIMIT1_STREET_NAME")) = Trim(cboCrossStreet1.Text.Split(CChar("("))(0))
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_PAIR_NAMES")) = "{" & m_strFull_Name & "}{" & Trim(cboCrossStreet1.Text.Split(CChar("("))(0)) & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_X_Y_LINK")) = strLimit1_X_Y_Link
            ' Joins the looked-up link with the brace-wrapped names; for example, the link L1
            ' gives 'L1{Main St}{Elm St}' here and 'L1{route}' on the next line.
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_X_Y_PAIR_NAMES")) = strLimit1_X_Y_Link & "{" & m_strFull_Name & "}{" & Trim(cboCrossStreet1.Text.Split(CChar("("))(0)) & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_X_Y_ROUTE_NAME")) = strLimit1_X_Y_Link & "{" & m_strRoute & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_DISTANCE")) = nbxDistance1.Value
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_UNITS")) = cboUnits.Text
            ' Only the first character of the direction text is stored.
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_DIRECTION")) = cboDirection1.Text.Substring(0, 1)
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_PAIR_MEASURE")) = nbxPairMeasure1Feet.Value
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_MULTIPLIER")) = m_dLimit1_Multiplier
            ' Splitting on '(' yields a second part only when the combo text has a parenthesis:
            ' 'Elm St (N)' stores 'N', and text without one stores a single space.
            If UBound(cboCrossStreet1.Text.Split(CChar("("))) > 0 Then
                pFeature.Value(pSearchFCursor.FindField("LIMIT1_PAIR_CLARIFY")) = Trim(cboCrossStreet1.Text.Split(CChar("("))(1)).Substring(0, 1)
            Else
                pFeature.Value(pSearchFCursor.FindField("LIMIT1_PAIR_CLARIFY")) = " "
            End If
            pFeature.Value(pSearchFCursor.FindField("LIMIT1_PAIR_SPREAD")) = m_dLimit1_Pair_Spread

            pFeature.Value(pSearchFCursor.FindField("LIMIT2_STREET_NAME")) = Trim(cboCrossStreet2.Text.Split(CChar("("))(0))
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_PAIR_NAMES")) = "{" & m_strFull_Name & "}{" & Trim(cboCrossStreet2.Text.Split(CChar("("))(0)) & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_X_Y_LINK")) = strLimit2_X_Y_Link
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_X_Y_PAIR_NAMES")) = strLimit2_X_Y_Link & "{" & m_strFull_Name & "}{" & Trim(cboCrossStreet2.Text.Split(CChar("("))(0)) & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_X_Y_ROUTE_NAME")) = strLimit2_X_Y_Link & "{" & m_strRoute & "}"
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_DISTANCE")) = nbxDistance2.Value
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_UNITS")) = cboUnits.Text
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_DIRECTION")) = cboDirection2.Text.Substring(0, 1)
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_PAIR_MEASURE")) = nbxPairMeasure2Feet.Value
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_MULTIPLIER")) = m_dLimit2_Multiplier
            If UBound(cboCrossStreet2.Text.Split(CChar("("))) > 0 Then
                pFeature.Value(pSearchFCursor.FindField("LIMIT2_PAIR_CLARIFY")) = Trim(cboCrossStreet2.Text.Split(CChar("("))(1)).Substring(0, 1)
            Else
                pFeature.Value(pSearchFCursor.FindField("LIMIT2_PAIR_CLARIFY")) = " "
            End If
            pFeature.Value(pSearchFCursor.FindField("LIMIT2_PAIR_SPREAD")) = m_dLimit2_Pair_Spread

            ' Commits the edited values to the row through the update cursor.
            pSearchFCursor.UpdateFeature(pFeature)
        End If
        Marshal.ReleaseComObject(pSearchFCursor)

        ' A fresh cursor reads the same first row back after the update and takes LOC_ERROR and
        ' SHAPE from it.
        pSearchFCursor = pFLSearchSegment.FeatureClass.Update(Nothing, False)
        pFeature = pSearchFCursor.NextFeature
        strLOC_ERROR = ""
        If Not pFeature Is Nothing Then
            strLOC_ERROR = pFeature.Value(pSearchFCursor.FindField("LOC_ERROR"))
            ' The two listed LOC_ERROR values stop the display with a message; any other value,
            ' including an empty one, is treated as a usable line, and its shape and end points
            ' are kept.
            If strLOC_ERROR <> "ZERO LENGTH EXTENT" And strLOC_ERROR <> "ROUTE NOT FOUND" Then
                pLine = pFeature.Value(pSearchFCursor.FindField("SHAPE"))
                dX1 = pLine.FromPoint.X
                dY1 = pLine.FromPoint.Y
                dX2 = pLine.ToPoint.X
                dY2 = pLine.ToPoint.Y
            Else
                If strLOC_ERROR = "ZERO LENGTH EXTENT" Then
                    MsgBox("Location Error: Line is Zero Length and in a Gap." & vbNewLine &
                        "Please expand the road segment length.")
                Else
                    MsgBox("Invalid Route!  Please select a new Route.")
                End If
                Marshal.ReleaseComObject(pSearchFCursor)
                Exit Sub
            End If
        Else
            MsgBox("Invalid Data!  Please change the segment description data.")
            Marshal.ReleaseComObject(pSearchFCursor)
            Exit Sub
        End If
        Marshal.ReleaseComObject(pSearchFCursor)

        'Create minimum bounding rectangle for Mapping Purposes and Get Dimensions
        pGeoProcessor = New ESRI.ArcGIS.Geoprocessing.GeoProcessorClass()
        pGeoProcessor.OverwriteOutput = True
        pGeoProcessor.AddOutputsToMap = False
        Dim pParameters1 As IVariantArray
        pParameters1 = New ESRI.ArcGIS.esriSystem.VarArray
        pParameters1.Add("Search Segment")
        pParameters1.Add("in_memory/temprect")
        pParameters1.Add("RECTANGLE_BY_WIDTH")
        pParameters1.Add("NONE")
        pParameters1.Add("")
        pParameters1.Add("MBG_FIELDS")

        Dim message As Object = Nothing
        Try
            pGPResult = pGeoProcessor.Execute("MinimumBoundingGeometry_management", pParameters1, Nothing)

            If Not pGPResult Is Nothing Then
                ' Opens the tool's first output as a feature class from its path text.
                pOutFC = ReturnObjectfromResult(pGPResult, "Feature Class")
                pFCursor1 = pOutFC.Search(Nothing, False)

                pFeat1 = pFCursor1.NextFeature
                If Not pFeat1 Is Nothing Then
                    pGeo1 = pFeat1.Shape
                    pPoly1 = pGeo1
                    pArea1 = pPoly1
                    dblXCent1 = pArea1.Centroid.X
                    dblYCent1 = pArea1.Centroid.Y
                    dblHoriz_Dist = CDbl(pFeat1.Value(pFCursor1.FindField("MBG_Length")))
                    dblVert_Dist = CDbl(pFeat1.Value(pFCursor1.FindField("MBG_Width")))
                    ' Only the first rectangle is used: its centroid becomes the new view centre,
                    ' and its length, width and orientation set the rotation and scale.
                    orientationvalue = CDbl(pFeat1.Value(pFCursor1.FindField("MBG_Orientation")))

                    'Zoom map to scale
                    Dim lw As Double = 0
                    If chkRotate.Checked = True Then
                        Dim strPossibleAnchor As String = ""
                        ' The orientation is brought into the range 0 to 360 by a single wrap; for
                        ' example, -30 becomes 330.
                        If orientationvalue < 0 Then orientationvalue = 360.0 + orientationvalue
                        If orientationvalue > 360 Then orientationvalue = orientationvalue - 360
                        ' Each quarter maps the orientation to a map rotation lw: 45 gives 315,
                        ' 120 gives 30, 200 gives 290 and 330 gives 60.
                        If orientationvalue < 90 Then
                            lw = orientationvalue + 270
                            If Math.Abs(dX1 - dX2) > Math.Abs(dY1 - dY2) Then
                                If dX1 > dX2 Then strPossibleAnchor = "Top Right" Else strPossibleAnchor = "Top Left"
                            Else
                                If dY1 > dY2 Then strPossibleAnchor = "Top Right" Else strPossibleAnchor = "Top Left"
                            End If
                        ElseIf orientationvalue < 180 Then
                            lw = orientationvalue - 90
                            If Math.Abs(dX1 - dX2) > Math.Abs(dY1 - dY2) Then
                                If dX1 > dX2 Then strPossibleAnchor = "Top Right" Else strPossibleAnchor = "Top Left"
                            Else
                                If dY1 > dY2 Then strPossibleAnchor = "Top Left" Else strPossibleAnchor = "Top Right"
                            End If
                        ElseIf orientationvalue < 270 Then
                            lw = orientationvalue + 90
                            If Math.Abs(dX1 - dX2) > Math.Abs(dY1 - dY2) Then
                                If dX1 > dX2 Then strPossibleAnchor = "Top Left" Else strPossibleAnchor = "Top Left"
                            Else
                                If dY1 > dY2 Then strPossibleAnchor = "Top Left" Else strPossibleAnchor = "Top Left"
                            End If
                        ElseIf orientationvalue <= 360 Then
                            lw = orientationvalue - 270
                            If Math.Abs(dX1 - dX2) > Math.Abs(dY1 - dY2) Then
                                If dX1 > dX2 Then strPossibleAnchor = "Top Left" Else strPossibleAnchor = "Top Left"
                            Else
                                If dY1 > dY2 Then strPossibleAnchor = "Top Left" Else strPossibleAnchor = "Top Left"
                            End If
                        End If
                    End If

                    pPt = New ESRI.ArcGIS.Geometry.Point
                    pPt.PutCoords(dblXCent1, dblYCent1)

                    pExt = pActiveView.Extent
                    pExt.CenterAt(pPt)
                    pActiveView.Extent = pExt
                    ' The extent keeps its size and only its centre moves, so this width and
                    ' height are those of the current view.
                    Dim dExtentWidth As Double = pExt.XMax - pExt.XMin
                    Dim dExtentHeight As Double = pExt.YMax - pExt.YMin

                    ' The two ratios are reciprocals: a 2000 by 1000 extent gives 2 and 0.5 and
                    ' takes the wide branch below, and a square extent gives 1 and 1 and also
                    ' takes the wide branch.
                    Dim dWidthScale As Double = dExtentWidth / dExtentHeight
                    Dim dHeightScale As Double = dExtentHeight / dExtentWidth

                    pTransformation = pActiveView.ScreenDisplay.DisplayTransformation

                    If chkRotate.Checked = True Then
                        If dHeightScale > dWidthScale Then
                            ' For a view taller than it is wide, lw turns a further quarter: 315
                            ' becomes 45, and 60 becomes 330.
                            If lw <= 90 Then lw = lw + 270 Else lw = lw - 270
                            pTransformation.Rotation = lw
                            ' Both sides are multiplied by the same positive ratio, so this picks
                            ' the larger of MBG_Length and MBG_Width; a length of 500, a width of
                            ' 100 and a ratio of 0.5 give a scale ratio of 250.
                            If dblHoriz_Dist * dHeightScale >= dblVert_Dist * dHeightScale Then
                                pTransformation.ScaleRatio = dblHoriz_Dist * dHeightScale
                            Else
                                pTransformation.ScaleRatio = dblVert_Dist * dHeightScale
                            End If
                        Else
                            pTransformation.Rotation = lw
                            ' This is the same choice of the larger side; a length of 500 with a
                            ' ratio of 2 gives a scale ratio of 1000.
                            If dblHoriz_Dist * dWidthScale >= dblVert_Dist * dWidthScale Then
                                pTransformation.ScaleRatio = dblHoriz_Dist * dWidthScale
                            Else
                                pTransformation.ScaleRatio = dblVert_Dist * dWidthScale
                            End If
                        End If
                    Else
                        ' Without rotation, the view is turned back to rotation 0 and fitted to
                        ' the segment line's envelope instead of using the rectangle's scale.
                        pTransformation.Rotation = 0
                        Dim pGeo As ESRI.ArcGIS.Geometry.IGeometry
                        pGeo = pLine
                        pActiveView.Extent = pGeo.Envelope

                    End If

                    pActiveView.Refresh()

                    'ADJUST SCALE
                    pActiveView = pMapPrevious
                    ' After the first redraw, the final scale is set by ScaleZoomer on the map
                    ' document, and the view is then redrawn again.
                    pZoomToScale = New ScaleZoomer
                    mxDocument = My.ArcMap.Application.Document
                    pZoomToScale.ZoomToScale(mxDocument)
                    pZoomToScale = Nothing

                    pActiveView.Refresh()
                End If
                Marshal.ReleaseComObject(pFCursor1)
            Else
                ' With no geoprocessing result, the method returns without any message.
                Exit Sub
            End If
            pGeoProcessor = Nothing
            pGPResult = Nothing
        Catch ex As Exception
            ' Errors from the tool or from reading its output show both the exception text and the
            ' geoprocessor's messages.
            Dim strErrMsg = pGeoProcessor.GetMessages(message)
            MessageBox.Show(ex.Message & vbNewLine & strErrMsg, "Minimum Bounding Geometry error")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the first output of a geoprocessing result from its text path. 'Feature Class' and
    ''' 'Table' open the matching kind of dataset, any other type gives Nothing, and a failure shows
    ''' the exception and also gives Nothing.
    ''' </summary>
    Friend Function ReturnObjectfromResult(ByVal result As ESRI.ArcGIS.Geoprocessing.IGeoProcessorResult2, ByVal [Type] As String) As Object
        Dim pGPValue As ESRI.ArcGIS.Geodatabase.IGPValue
        Dim strOutput As String
        Dim gpUtilities As ESRI.ArcGIS.Geoprocessing.IGPUtilities3 = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass()
        Try
            pGPValue = result.GetOutput(0)
            strOutput = pGPValue.GetAsText
            Select Case [Type]
                Case "Feature Class"
                    Return gpUtilities.OpenFeatureClassFromString(strOutput)
                Case "Table"
                    Return gpUtilities.OpenTableFromString(strOutput)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Return FeatureClass error")
            Return Nothing
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Shows a processing state on the button while the map work runs; Me.Refresh repaints the
    ''' button before the long call blocks the UI thread.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        Dim l_BackColor As System.Drawing.Color
        cmdSubmit.Text = "Processing"
        l_BackColor = cmdSubmit.BackColor
        cmdSubmit.BackColor = System.Drawing.Color.Coral
        Me.Refresh()
        ' A measured length of zero, or a form that has not finished loading, cancels the submit
        ' and restores the button.
        If nbxMeasureLengthFeet.Value = 0 Or m_FormLoaded = False Then
            cmdSubmit.Text = "Submit"
            cmdSubmit.BackColor = l_BackColor
            Exit Sub
        End If
        SetMapLayerDisplay()
        My.ArcMap.Document.ActiveView.Refresh()

        cmdSubmit.Text = "Submit"
        cmdSubmit.BackColor = l_BackColor
        ' The form is hidden after every run that reaches this point, whether or not the segment
        ' was displayed.
        Me.Hide()
    End Sub
End Class
