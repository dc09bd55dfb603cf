' Fills the search-segment form from layers in the ArcMap focus map. Any missing layer is loaded
' from a layer file, and the Search Segment event layer is rebuilt when its data source differs
' from the geoprocessing workspace. PopulateForm resolves each layer by name to an index and then
' to a feature layer, keeping the routes and pair-limit layers in form fields. GetTextElements
' copies the first stored segment row into the m_str and m_d fields, filters Search Road to that
' route and derives the measure range and maximum offsets. PopulateForm fills the numeric boxes,
' lists and directions only after that call, and sets m_FormLoaded last.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Catalog

Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each layer lookup follows the same pattern: find by name, and when the result is -1, add the
    ''' layer file and look the name up again. The index is then turned into a feature layer, which
    ''' is Nothing if the entry is not a feature layer.
    ''' </summary>
    Private Sub PopulateForm()
        Dim pActiveView As IActiveView
        Dim lIndex As Integer
        Dim sPath As String
        Dim pMap As IMap
        Dim strSearchSegmentTable As String
        Dim pFLSearchRoad As IFeatureLayer
        Dim pOldSearchSegmentLayer As ILayer
        Dim sOldPath As String = ""
        Dim sNewPath As String = ""
        Dim pFLSearchSegment As IFeatureLayer
        Dim pFLD1 As IFeatureLayerDefinition2


        ' The focus map object is used through IActiveView, which the lookup helpers take. The
        ' value -1 is their not-found result.
        pActiveView = My.ArcMap.Document.FocusMap
        lIndex = -1
        sPath = ""

        pMap = pActiveView.FocusMap
        lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Routes")

        ' Setting the IGxFile path on a GxLayer loads the layer file so its Layer can be added.
        ' The index is looked up again afterwards because AddLayer decides where the new layer
        ' lands.
        If lIndex = -1 Then
            Dim pGxLayer1 As IGxLayer = New GxLayer
            Dim pGxFile1 As IGxFile = pGxLayer1
            sPath = "\\fileserver.example\Share\CustomApps\appuser\Layers\Search Routes.lyr"
            pGxFile1.Path = sPath
            pMap.AddLayer(pGxLayer1.Layer)
            pGxLayer1 = Nothing
            lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Routes")
        End If

        ' m_FLRoutes is Nothing if the name still cannot be found or the entry is not a feature
        ' layer.
        m_FLRoutes = GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex)

        lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Road")

        If lIndex = -1 Then
            Dim pGxLayer2 As IGxLayer = New GxLayer
            Dim pGxFile2 As IGxFile = pGxLayer2
            sPath = "\\fileserver.example\Share\CustomApps\appuser\Layers\Search Road.lyr"
            pGxFile2.Path = sPath
            pMap.AddLayer(pGxLayer2.Layer)
            pGxLayer2 = Nothing
            lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Road")
        End If

        pFLSearchRoad = GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex)

        lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")

        ' An existing Search Segment layer gets its table created in the current geoprocessing
        ' workspace. The workspace type is chosen by whether the path contains ".gdb" (file
        ' geodatabase) or ".mdb" (Access geodatabase); any other workspace skips table creation.
        If lIndex > -1 Then
            Dim pGPsegsearch As IGeoProcessor2 = New GeoProcessor
            ' The workspace environment comes back as an Object, so it is converted to a path
            ' string before the ".gdb" and ".mdb" tests.
            sOldPath = CStr(pGPsegsearch.GetEnvironmentValue("workspace"))
            strSearchSegmentTable = "Search_Segment"
            Dim pFields As IFields = CreateFieldsCollectionForTable()
            Dim workspaceFactory As IWorkspaceFactory = Nothing
            Dim workspace As IWorkspace2 = Nothing
            If InStr(sOldPath, ".gdb") > 0 Then
                workspaceFactory = CType(CreateObject("esriDataSourcesGDB.FileGDBWorkspaceFactory"), IWorkspaceFactory)
                workspace = CType(workspaceFactory.OpenFromFile(sOldPath, 0), IWorkspace2)
                CreateTable(workspace, strSearchSegmentTable, pFields)
            ElseIf InStr(sOldPath, ".mdb") > 0 Then
                workspaceFactory = CType(CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory"), IWorkspaceFactory)
                workspace = CType(workspaceFactory.OpenFromFile(sOldPath, 0), IWorkspace2)
                CreateTable(workspace, strSearchSegmentTable, pFields)
            End If

            pOldSearchSegmentLayer = CType(GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex), ILayer)

            ' The layer's data source path is compared with the workspace path. When they differ,
            ' the layer is deleted and rebuilt by MakeRouteEventLayer, and the index is looked up
            ' again because deleting and re-adding moves the layer.
            sNewPath = GetPathForALayer(pOldSearchSegmentLayer)

            If Not sOldPath Is Nothing And Not sNewPath Is Nothing Then
                If sNewPath <> sOldPath Then
                    pMap.DeleteLayer(pOldSearchSegmentLayer)
                    MakeRouteEventLayer()
                    lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")
                End If
            End If
        End If

        ' When no Search Segment layer is in the map, the table is created in the workspace and
        ' the event layer is built. With a workspace that is neither ".gdb" nor ".mdb", lIndex
        ' stays -1 and pFLSearchSegment becomes Nothing.
        If lIndex = -1 Then
            Dim pGPsegsearch As IGeoProcessor2 = New GeoProcessor
            sOldPath = CStr(pGPsegsearch.GetEnvironmentValue("workspace"))
            strSearchSegmentTable = "Search_Segment"
            Dim pFields As IFields = CreateFieldsCollectionForTable()
            If InStr(sOldPath, ".gdb") > 0 Then
                Dim workspaceFactory As IWorkspaceFactory = CType(CreateObject("esriDataSourcesGDB.FileGDBWorkspaceFactory"), IWorkspaceFactory)
                Dim workspace As IWorkspace2 = CType(workspaceFactory.OpenFromFile(sOldPath, 0), IWorkspace2)
                CreateTable(workspace, strSearchSegmentTable, pFields)
                MakeRouteEventLayer()
                lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")
            ElseIf InStr(sOldPath, ".mdb") > 0 Then
                Dim workspaceFactory As IWorkspaceFactory = CType(CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory"), IWorkspaceFactory)
                Dim workspace As IWorkspace2 = CType(workspaceFactory.OpenFromFile(sOldPath, 0), IWorkspace2)
                CreateTable(workspace, strSearchSegmentTable, pFields)
                MakeRouteEventLayer()
                lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")
            End If
        End If

        ' lIndex here is either the existing Search Segment index or the one found after the layer
        ' was built.
        pFLSearchSegment = GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex)

        lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Limit 2 Pair Names")

        If lIndex = -1 Then
            Dim pGxLayer3 As IGxLayer = New GxLayer
            Dim pGxFile3 As IGxFile = pGxLayer3
            sPath = "\\fileserver.example\Share\CustomApps\appuser\Layers\Search Limit 2 Pair Names.lyr"
            pGxFile3.Path = sPath
            pMap.AddLayer(pGxLayer3.Layer)
            pGxLayer3 = Nothing
            lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Limit 2 Pair Names")
        End If

        m_FLPairLimit2 = GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex)

        lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Limit 1 Pair Names")

        If lIndex = -1 Then
            Dim pGxLayer4 As IGxLayer = New GxLayer
            Dim pGxFile4 As IGxFile = pGxLayer4
            sPath = "\\fileserver.example\Share\CustomApps\appuser\Layers\Search Limit 1 Pair Names.lyr"
            pGxFile4.Path = sPath
            pMap.AddLayer(pGxLayer4.Layer)
            pGxLayer4 = Nothing
            lIndex = GetIndexNumberFromLayerName(pActiveView, "Search Limit 1 Pair Names")
        End If

        ' GetTextElements fills m_strRoute and the limit fields from the first Search Segment row.
        ' It must run before the definition expression below and before any of the measure boxes
        ' are filled. Without the layer there is no stored segment, and the fields stay empty.
        If Not pFLSearchSegment Is Nothing Then GetTextElements(pFLSearchSegment)

        pFLD1 = Nothing

        ' Filters Search Road to the stored route. For example, m_strRoute "R12" gives the value
        ' of fldRoute followed by " = 'R12'".
        pFLD1 = CType(pFLSearchRoad, IFeatureLayerDefinition2)
        pFLD1.DefinitionExpression = fldRoute & " = " & "'" & m_strRoute & "'"

        ' lIndex still holds the Search Limit 1 Pair Names index from the lookup above, because
        ' none of the lines in between reassign it.
        m_FLPairLimit1 = GetFeatureLayerFromLayerIndexNumber(pActiveView, lIndex)

        ' Each box is filled only when its stored text is numeric. Mile boxes are feet divided by
        ' 5280 and rounded to 8 places; for example, 2640 feet shows as 0.5.
        If IsNumeric(m_strLimit1_Distance) = True Then
            nbxDistance1.Value = CDec(CDbl(m_strLimit1_Distance))
        End If
        If IsNumeric(m_strLimit2_Distance) = True Then
            nbxDistance2.Value = CDec(CDbl(m_strLimit2_Distance))
        End If
        If IsNumeric(m_strLimit1_Pair_Measure) = True Then
            nbxPairMeasure1Feet.Value = CDec(CDbl(m_strLimit1_Pair_Measure))
            nbxPairMeasure1Miles.Value = CDec(Math.Round(CDbl(m_strLimit1_Pair_Measure) / 5280, 8))
        End If
        If IsNumeric(m_strLimit2_Pair_Measure) = True Then
            nbxPairMeasure2Feet.Value = CDec(CDbl(m_strLimit2_Pair_Measure))
            nbxPairMeasure2Miles.Value = CDec(Math.Round(CDbl(m_strLimit2_Pair_Measure) / 5280, 8))
        End If
        If IsNumeric(m_strLimit1_Measure) = True Then
            nbxOffsetMeasure1Feet.Value = CDec(CDbl(m_strLimit1_Measure))
            nbxOffsetMeasure1Miles.Value = CDec(Math.Round(CDbl(m_strLimit1_Measure) / 5280, 8))
            ' GetOffset1 runs after both offset boxes hold the limit 1 measure, so it works from
            ' the stored values.
            GetOffset1()
        End If
        If IsNumeric(m_strLimit2_Measure) = True Then
            nbxOffsetMeasure2Feet.Value = CDec(CDbl(m_strLimit2_Measure))
            nbxOffsetMeasure2Miles.Value = CDec(Math.Round(CDbl(m_strLimit2_Measure) / 5280, 8))
            GetOffset2()
        End If
        If IsNumeric(m_strLimit1_Measure) = True And IsNumeric(m_strLimit2_Measure) = True Then
            ' The length in feet is the absolute difference of the two measures, each rounded to 4
            ' places. For example, measures 1000 and 6280 give 5280 feet and 1 mile.
            nbxMeasureLengthFeet.Value = CDec(Math.Round(Math.Abs(Math.Round(CDbl(m_strLimit1_Measure), 4) - Math.Round(CDbl(m_strLimit2_Measure), 4)), 4))
            nbxMeasureLengthMiles.Value = CDec(Math.Round(Math.Abs(CDbl(m_strLimit1_Measure) - CDbl(m_strLimit2_Measure)) / 5280, 8))
        End If

        GetPrimaryRoadsList()
        GetRoutesList()
        ' Highlights the route box when it offers more than one route, and leaves it white
        ' otherwise.
        If cboRoutes.Items.Count > 1 Then
            cboRoutes.BackColor = Color.PowderBlue
        Else
            cboRoutes.BackColor = Color.FromArgb(255, 255, 255)
        End If

        GetCrossStreetLists()

        ' The direction texts are the full words that GetTextElements produced from the
        ' single-letter codes.
        cboDirection1.Text = m_strLimit1_Direction
        cboDirection2.Text = m_strLimit2_Direction

        ' Set only after every control has been filled from the stored segment.
        m_FormLoaded = True

    End Sub

    ''' <summary>
    ''' Reads only the first row of the layer's feature class, because the search has no filter and
    ''' just one NextFeature call is made. Fields that come from that row keep their previous values
    ''' when the class is empty.
    ''' </summary>
    Private Sub GetTextElements(ByVal pFLLayer As IFeatureLayer)
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeature As IRow

        Dim lID As Integer
        Dim pActiveView As IActiveView


        pFeatureCursor = pFLLayer.FeatureClass.Search(Nothing, False)

        pFeature = pFeatureCursor.NextFeature


        If Not pFeature Is Nothing Then

            ' m_strPrimary and m_strFull_Name are both taken from the same fldFull_Name column.
            m_strPrimary = CType(pFeature.Value(pFeatureCursor.FindField(fldFull_Name)), String)
            m_strFull_Name = CType(pFeature.Value(pFeatureCursor.FindField(fldFull_Name)), String)
            m_strRoute = CType(pFeature.Value(pFeatureCursor.FindField(fldRID)), String)
            m_strLimit1_Street_Name = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_STREET_NAME")), String)
            m_strLimit1_Pair_Measure = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_PAIR_MEASURE")), String)
            ' Str turns a number into text with a leading space for non-negative values, so 150
            ' becomes " 150". IsNumeric and CDbl still accept that text.
            m_strLimit1_Distance = Str(pFeature.Value(pFeatureCursor.FindField("LIMIT1_DISTANCE")))
            m_strLimit1_Units = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_UNITS")), String)
            ' Only limit 1 has a units column that is read; limit 2 always uses the same units.
            m_strLimit2_Units = m_strLimit1_Units
            m_strLimit1_Direction = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_DIRECTION")), String)

            ' Expands the letter codes E, N, S and W to full words. Any other value is kept as
            ' read.
            Select Case m_strLimit1_Direction
                Case "E"
                    m_strLimit1_Direction = "East"
                Case "N"
                    m_strLimit1_Direction = "North"
                Case "S"
                    m_strLimit1_Direction = "South"
                Case "W"
                    m_strLimit1_Direction = "West"
            End Select

            m_strLimit1_Measure = Str(pFeature.Value(pFeatureCursor.FindField("LIMIT1_MEASURE")))
            m_dLimit1_Multiplier = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_MULTIPLIER")), Double)
            m_strLimit1_Pair_Clarify = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_PAIR_CLARIFY")), String)
            ' Clarifying text that compares greater than a single space is appended in
            ' parentheses. For example, "Main St" with "North" becomes "Main St (North)".
            If m_strLimit1_Pair_Clarify > " " Then
                m_strLimit1_Street_Name = m_strLimit1_Street_Name & " (" & m_strLimit1_Pair_Clarify & ")"
            End If
            m_dLimit1_Pair_Spread = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT1_PAIR_SPREAD")), Double)
            m_strArea_Plan_Abbreviation = CType(pFeature.Value(pFeatureCursor.FindField(fldArea_Plan_Abbreviation)), String)

            m_strLimit2_Street_Name = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_STREET_NAME")), String)
            m_strLimit2_Pair_Measure = Str(pFeature.Value(pFeatureCursor.FindField("LIMIT2_PAIR_MEASURe")))
            m_strLimit2_Distance = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_DISTANCE")), String)
            m_strLimit2_Direction = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_DIRECTION")), String)
            Select Case m_strLimit2_Direction
                Case "E"
                    m_strLimit2_Direction = "East"
                Case "N"
                    m_strLimit2_Direction = "North"
                Case "S"
                    m_strLimit2_Direction = "South"
                Case "W"
                    m_strLimit2_Direction = "West"
            End Select
            m_strLimit2_Measure = Str(pFeature.Value(pFeatureCursor.FindField("LIMIT2_MEASURE")))
            m_dLimit2_Multiplier = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_MULTIPLIER")), Double)
            m_strLimit2_Pair_Clarify = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_PAIR_CLARIFY")), String)
            If m_strLimit2_Pair_Clarify > " " Then
                m_strLimit2_Street_Name = m_strLimit2_Street_Name & " (" & m_strLimit2_Pair_Clarify & ")"
            End If
            m_dLimit2_Pair_Spread = CType(pFeature.Value(pFeatureCursor.FindField("LIMIT2_PAIR_SPREAD")), Double)

        End If
        ' Releases the cursor's COM object now instead of waiting for garbage collection; the
        ' variable is reused for the road search below.
        Marshal.ReleaseComObject(pFeatureCursor)

        cboUnits.Text = m_strLimit1_Units

        nbxOffsetMeasure1Feet.Value = CDec(m_strLimit1_Measure)
        nbxOffsetMeasure1Miles.Value = CDec(Math.Round(CDec(m_strLimit1_Measure) / 5280, 8))
        nbxDistance1.Value = CDec(m_strLimit1_Distance)
        ' Offsets are kept in feet, so a distance in miles is multiplied by 5280. For example,
        ' 0.25 miles gives 1320.
        If m_strLimit1_Units = "Miles" Then
            m_dLimit1_Offset = Convert.ToDouble(nbxDistance1.Value * 5280)
        Else
            m_dLimit1_Offset = Convert.ToDouble(nbxDistance1.Value)
        End If
        GetOffset1()

        nbxOffsetMeasure2Feet.Value = CDec(m_strLimit2_Measure)
        nbxOffsetMeasure2Miles.Value = CDec(Math.Round(CDec(m_strLimit2_Measure) / 5280, 8))
        nbxDistance2.Value = CDec(m_strLimit2_Distance)
        If m_strLimit2_Units = "Miles" Then
            m_dLimit2_Offset = Convert.ToDouble(nbxDistance2.Value * 5280)
        Else
            m_dLimit2_Offset = Convert.ToDouble(nbxDistance2.Value)
        End If
        GetOffset2()

        ' Recomputes both offsets from the stored distance strings, using limit 1's units for
        ' both, and sets the box formats to match. This happens only when the limit 1 distance is
        ' numeric.
        If m_strLimit1_Units = "Feet" Then
            If IsNumeric(m_strLimit1_Distance) = True Then
                m_dLimit1_Offset = CDbl(m_strLimit1_Distance)
                m_dLimit2_Offset = CDbl(m_strLimit2_Distance)
                nbxDistance1.Format = "#,##0.00 Feet"
                nbxDistance2.Format = "#,##0.00 Feet"
            End If
        Else
            If IsNumeric(m_strLimit1_Distance) = True Then
                m_dLimit1_Offset = CDbl(m_strLimit1_Distance) * 5280
                m_dLimit2_Offset = CDbl(m_strLimit2_Distance) * 5280
                nbxDistance1.Format = "#,##0.00 Miles"
                nbxDistance2.Format = "#,##0.00 Miles"
            End If
        End If

        ' Looks up Search Road separately from PopulateForm, so this method also works when called
        ' on its own.
        lID = -1
        pActiveView = My.ArcMap.Document.FocusMap
        lID = GetIndexNumberFromLayerName(pActiveView, "Search Road")

        If lID <> -1 Then


            Dim pFLLayer2 As IFeatureLayer
            pFLLayer2 = GetFeatureLayerFromLayerIndexNumber(pActiveView, lID)



            Dim pFLD3 As IFeatureLayerDefinition2
            pFLD3 = Nothing

            pFLD3 = CType(pFLLayer2, IFeatureLayerDefinition2)
            ' The route filter is applied and the view refreshed before searching, because the
            ' search goes through the layer rather than its feature class. The first feature read
            ' therefore belongs to the stored route.
            pFLD3.DefinitionExpression = fldRoute & " = " & "'" & m_strRoute & "'"
            pActiveView.Refresh()
            pFeatureCursor = Nothing
            pFeatureCursor = pFLLayer2.Search(Nothing, False)
            pFeature = Nothing
            pFeature = pFeatureCursor.NextFeature

            If Not pFeature Is Nothing Then
                iFromM = pFeature.Fields.FindField(fldFrom_Measure)
                iToM = pFeature.Fields.FindField(fldTo_Measure)
                m_dFromM = CType(pFeature.Value(iFromM), Double)
                m_dToM = CType(pFeature.Value(iToM), Double)
                ' Orders the from and to measures so the range is correct whichever way the route
                ' runs. For example, from 5000 and to 1000 give a minimum of 1000 and a maximum of
                ' 5000.
                If m_dFromM <= m_dToM Then
                    m_dMinMeasure = m_dFromM
                    m_dMaxMeasure = m_dToM
                Else
                    m_dMinMeasure = m_dToM
                    m_dMaxMeasure = m_dFromM
                End If

                ' A multiplier of 1 measures the room from the pair measure up to the maximum; any
                ' other value measures down to the minimum. For example, a maximum of 5000 and a
                ' pair measure of 3200 give 1800.
                If m_dLimit1_Multiplier = 1 Then
                    m_dMaxOffset1 = Math.Round(m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure), 4)
                    lblMaxOffset1.Text = Str(Math.Round(m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure), 4))
                Else
                    m_dMaxOffset1 = CDbl(Str(Math.Round(CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure, 4)))
                    lblMaxOffset1.Text = Str(Math.Round(CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure, 4))
                End If

                ' Only the label is converted to miles. m_dMaxOffset1 stays in feet.
                If m_strLimit1_Units = "Miles" Then
                    lblMaxOffset1.Text = CStr(Math.Round(CDbl(lblMaxOffset1.Text) / 5280, 8))
                End If

                ' With no room to offset, the distance box is disabled.
                If m_dMaxOffset1 = 0 Then
                    nbxDistance1.Enabled = False
                Else
                    nbxDistance1.Enabled = True
                End If

                If m_dLimit2_Multiplier = 1 Then
                    m_dMaxOffset2 = Math.Round(m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure), 4)
                    lblMaxOffset2.Text = Str(Math.Round(m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure), 4))
                Else
                    m_dMaxOffset2 = CDbl(Str(Math.Round(CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure, 4)))
                    lblMaxOffset2.Text = Str(Math.Round(CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure, 4))
                End If

                ' As for limit 2, only the label changes units, and it follows limit 2 units,
                ' which were copied from limit 1.
                If m_strLimit2_Units = "Miles" Then
                    lblMaxOffset2.Text = CStr(Math.Round(CDbl(lblMaxOffset2.Text) / 5280, 8))
                End If

                If m_dMaxOffset2 = 0 Then
                    nbxDistance2.Enabled = False
                Else
                    nbxDistance2.Enabled = True
                End If

            End If
            ' Released inside the If, because this cursor exists only when Search Road was found.
            Marshal.ReleaseComObject(pFeatureCursor)
        End If

    End Sub

    ''' <summary>
    ''' Scans only the top-level layers by position, so a layer inside a group layer is not found.
    ''' Returns the first index whose name equals layerName, or -1 when the inputs are Nothing or no
    ''' layer matches.
    ''' </summary>
    Public Function GetIndexNumberFromLayerName(ByVal activeView As IActiveView, ByVal layerName As String) As Integer

        If activeView Is Nothing OrElse layerName Is Nothing Then Return -1

        Dim pMap As IMap = activeView.FocusMap
        Dim lLayerCount As Integer = pMap.LayerCount

        For i As Integer = 0 To lLayerCount - 1
            If layerName = pMap.Layer(i).Name Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Unlike the index lookup, this enumerates nested layers too and returns the first layer with
    ''' a matching name. It returns Nothing on Nothing inputs, when no layer matches, or when
    ''' enumeration throws.
    ''' </summary>
    Public Function GetLayerByName(ByVal map As IMap, ByVal layerName As String) As ILayer
        Dim layer As ILayer

        'check for proper input parms
        If map Is Nothing OrElse layerName Is Nothing Then Return Nothing

        Try
            'get enumlayer
            Dim enumLayer As IEnumLayer = map.Layers(Nothing, True)
            enumLayer.Reset()

            'look for the layer in the enumerator
            layer = enumLayer.Next
            While Not layer Is Nothing
                If layerName = layer.Name Then
                    Return layer
                End If
                layer = enumLayer.Next
            End While
        Catch ex As Exception
            Return Nothing
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for a negative or out-of-range index, or when the layer at that position is
    ''' not an IFeatureLayer2, such as a group layer.
    ''' </summary>
    Public Function GetFeatureLayerFromLayerIndexNumber(ByVal activeView As IActiveView, ByVal layerIndex As Integer) As IFeatureLayer2
        If activeView Is Nothing OrElse layerIndex < 0 Then Return Nothing

        Dim pMap As IMap = activeView.FocusMap

        If (layerIndex < pMap.LayerCount) Then
            Dim layer = pMap.Layer(layerIndex)
            If TypeOf (layer) Is IFeatureLayer2 Then
                Return CType(activeView.FocusMap.Layer(layerIndex), IFeatureLayer2)
            End If
        End If

        Return Nothing
    End Function

End Class
