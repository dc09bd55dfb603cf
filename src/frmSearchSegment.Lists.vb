' Fills the search form's chained combo boxes from two feature layers: primary road names, then
' the routes carrying the chosen name, then the cross streets along the chosen route. Each list
' restores the member-stored selection if it is still present. Otherwise it falls back to a
' default and stores that default back, so the next list down is queried with a valid value.
' GetCrossStreetLists also reads the chosen route's first feature to derive its measure range,
' compass directions and sinuosity, and these decide how the cross streets are ordered. GetOffset1
' and GetOffset2 convert the entered limit distances to feet.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB

Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.UserControl
Imports System.Data.SqlClient

Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both length boxes turn red when the feet value is zero, flagging a zero-length measure, and
    ''' return to the pale yellow input colour otherwise.
    ''' </summary>
    Private Sub nbxMeasureLength_NullableValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nbxMeasureLengthFeet.NullableValueChanged
        If nbxMeasureLengthFeet.Value = 0 Then
            nbxMeasureLengthFeet.BackColor = Color.Red
            nbxMeasureLengthMiles.BackColor = Color.Red
        Else
            nbxMeasureLengthFeet.BackColor = Color.FromArgb(255, 255, 225)
            nbxMeasureLengthMiles.BackColor = Color.FromArgb(255, 255, 225)
        End If
    End Sub

    Private Sub GetPrimaryRoadsList()
        Dim pQueryFilter As IQueryFilter = New QueryFilter
        ' Comparing with ' ' keeps only rows whose route and full name are both non-empty; null
        ' values fail the comparison and are also dropped.
        pQueryFilter.WhereClause = fldRoute & " > ' ' AND " & fldFull_Name & " > ' '"

        Dim pFCursor As IFeatureCursor = m_FLRoutes.Search(pQueryFilter, True)

        Dim pDataStats As IDataStatisticsECL = New DataStatisticsClassECL
        pDataStats.Field = fldFull_Name
        pDataStats.Cursor = pFCursor
        Dim pUniqueRdsList As System.Collections.IEnumerator = pDataStats.UniqueValues

        cboPrimaryRoads.BeginUpdate()
        cboPrimaryRoads.Items.Clear()

        pUniqueRdsList.Reset()
        ' The loop count comes from UniqueValueCount, and MoveNext runs before each Current read
        ' because Reset places the enumerator before the first value. Values are uppercased, so
        ' the later Contains check only matches an uppercase m_strPrimary.
        For i = 0 To pDataStats.UniqueValueCount - 1
            pUniqueRdsList.MoveNext()
            cboPrimaryRoads.Items.Add(UCase(pUniqueRdsList.Current))
        Next

        ' The cursor is released explicitly so its COM resources are freed now rather than at
        ' garbage collection.
        If Not pQueryFilter Is Nothing Then Marshal.ReleaseComObject(pQueryFilter)
        If Not pFCursor Is Nothing Then Marshal.ReleaseComObject(pFCursor)
        If Not pDataStats Is Nothing Then pDataStats = Nothing

        cboPrimaryRoads.EndUpdate()

        ' The previous road is kept if it still appears; otherwise the first name is chosen and
        ' saved, so GetRoutesList then filters on a name that exists.
        If cboPrimaryRoads.Items.Contains(m_strPrimary) Then
            cboPrimaryRoads.Text = m_strPrimary
        ElseIf cboPrimaryRoads.Items.Count > 0 Then
            cboPrimaryRoads.Text = cboPrimaryRoads.Items.Item(0)
            m_strPrimary = cboPrimaryRoads.Text
        End If

    End Sub

    Private Sub GetRoutesList()
        Dim pQueryFilter As IQueryFilter = New QueryFilter
        ' Single quotes are doubled so the name stays one SQL string literal, e.g. O'NEIL becomes
        ' O''NEIL.
        Dim strPrimaryRoadName As String = Replace(cboPrimaryRoads.Text, "'", "''")
        pQueryFilter.WhereClause = fldRoute & " > ' ' AND " & fldFull_Name & " = '" & strPrimaryRoadName & "'"
        Dim pDataStats As IDataStatisticsECL = New DataStatisticsClassECL
        Dim pFCursor As IFeatureCursor = m_FLRoutes.Search(pQueryFilter, True)
        pDataStats.Field = fldRoute
        pDataStats.Cursor = pFCursor

        Dim pUniqueRtesList As System.Collections.IEnumerator = pDataStats.UniqueValues
        cboRoutes.BeginUpdate()
        cboRoutes.Items.Clear()

        pUniqueRtesList.Reset()
        For i = 0 To pDataStats.UniqueValueCount - 1
            pUniqueRtesList.MoveNext()
            cboRoutes.Items.Add(UCase(pUniqueRtesList.Current))
        Next

        If Not pQueryFilter Is Nothing Then Marshal.ReleaseComObject(pQueryFilter)
        If Not pDataStats Is Nothing Then pDataStats = Nothing
        If Not pFCursor Is Nothing Then Marshal.ReleaseComObject(pFCursor)
        cboRoutes.EndUpdate()

        ' The previous route is kept if listed, else the first route becomes current and feeds
        ' GetCrossStreetLists through m_strRoute.
        If cboRoutes.Items.Contains(m_strRoute) Then
            cboRoutes.Text = m_strRoute
        ElseIf cboRoutes.Items.Count > 0 Then
            cboRoutes.Text = cboRoutes.Items.Item(0)
            m_strRoute = cboRoutes.Text
        End If

    End Sub

    Private Sub GetCrossStreetLists()
        ' The flag stays True while the cross street lists are cleared, refilled and given text,
        ' and is reset at the end of the method.
        m_bCrossStreetUpdate = True

        Dim pQueryFilter As IQueryFilter
        pQueryFilter = New QueryFilter
        pQueryFilter.WhereClause = fldRoute & " = '" & Replace(m_strRoute, "'", "''") & "'"
        pQueryFilter.SubFields = fldRoute & ", " & fldFrom_Measure & ", " & fldTo_Measure & ", " & fldLine_Link & ", " & fldFull_Name & ", " & fldArea_Plan_Abbreviation
        Dim pFCursor As IFeatureCursor
        pFCursor = m_FLRoutes.Search(pQueryFilter, True)

        iRoute = pFCursor.FindField(fldRoute)
        iFromM = pFCursor.FindField(fldFrom_Measure)
        iToM = pFCursor.FindField(fldTo_Measure)
        iLine_Link = pFCursor.FindField(fldLine_Link)
        iFull_Name = pFCursor.FindField(fldFull_Name)
        iArea_Plan_Abbreviation = pFCursor.FindField(fldArea_Plan_Abbreviation)

        Dim pFeature As IFeature
        ' Only the first feature of the route is read; if none matches, the measure, coordinate
        ' and name members keep their earlier values.
        pFeature = pFCursor.NextFeature()
        If Not pFeature Is Nothing Then
            m_dFromM = pFeature.Value(iFromM)
            m_dToM = pFeature.Value(iToM)
            m_strLine_Link = pFeature.Value(iLine_Link)
            m_strFull_Name = pFeature.Value(iFull_Name)
            m_strArea_Plan_Abbreviation = pFeature.Value(iArea_Plan_Abbreviation)
            ' The line link string is cut at fixed positions into 12-character fields, 14
            ' characters apart: from X, from Y, to X, to Y, then route length, each converted to
            ' Double on assignment. A string shorter than 69 characters throws here.
            m_dFromX = m_strLine_Link.Substring(1, 12)
            m_dFromY = m_strLine_Link.Substring(15, 12)
            m_dToX = m_strLine_Link.Substring(29, 12)
            m_dToY = m_strLine_Link.Substring(43, 12)
            m_dRouteLen = m_strLine_Link.Substring(57, 12)
        End If
        Marshal.ReleaseComObject(pFCursor)

        m_dMeasureLen = Math.Abs(m_dToM - m_dFromM)
        m_dDeltaX = Math.Abs(m_dFromX - m_dToX)
        m_dDeltaY = Math.Abs(m_dFromY - m_dToY)

        ' The axis with the larger end-to-end difference gives the primary direction pair and the
        ' other axis gives the secondary pair. Example: from (100,500) to (900,300) with measures
        ' 0 to 1000 gives deltaX 800 >= deltaY 200, so increasing measure is East and the
        ' secondary increase is South. Each pair flips when the measures run backward.
        If m_dDeltaX >= m_dDeltaY Then
            If m_dFromM <= m_dToM Then
                m_dMinMeasure = m_dFromM
                m_dMaxMeasure = m_dToM
                If m_dFromX <= m_dToX Then
                    m_strIncreaseMeasure = "East"
                    m_strDecreaseMeasure = "West"
                Else
                    m_strIncreaseMeasure = "West"
                    m_strDecreaseMeasure = "East"
                End If
                If m_dFromY > m_dToY Then
                    m_strIncrease2Measure = "South"
                    m_strDecrease2Measure = "North"
                Else
                    m_strIncrease2Measure = "North"
                    m_strDecrease2Measure = "South"
                End If
            Else
                m_dMinMeasure = m_dToM
                m_dMaxMeasure = m_dFromM
                If m_dFromX <= m_dToX Then
                    m_strIncreaseMeasure = "West"
                    m_strDecreaseMeasure = "East"
                Else
                    m_strIncreaseMeasure = "East"
                    m_strDecreaseMeasure = "West"
                End If
                If m_dFromY > m_dToY Then
                    m_strIncrease2Measure = "North"
                    m_strDecrease2Measure = "South"
                Else
                    m_strIncrease2Measure = "South"
                    m_strDecrease2Measure = "North"
                End If
            End If
        Else
            If m_dFromM <= m_dToM Then
                m_dMinMeasure = m_dFromM
                m_dMaxMeasure = m_dToM
                If m_dFromY > m_dToY Then
                    m_strIncreaseMeasure = "South"
                    m_strDecreaseMeasure = "North"
                Else
                    m_strIncreaseMeasure = "North"
                    m_strDecreaseMeasure = "South"
                End If
                If m_dFromX <= m_dToX Then
                    m_strIncrease2Measure = "East"
                    m_strDecrease2Measure = "West"
                Else
                    m_strIncrease2Measure = "West"
                    m_strDecrease2Measure = "East"
                End If
            Else
                m_dMinMeasure = m_dToM
                m_dMaxMeasure = m_dFromM
                If m_dFromY > m_dToY Then
                    m_strIncreaseMeasure = "North"
                    m_strDecreaseMeasure = "South"
                Else
                    m_strIncreaseMeasure = "South"
                    m_strDecreaseMeasure = "North"
                End If
                If m_dFromX <= m_dToX Then
                    m_strIncrease2Measure = "West"
                    m_strDecrease2Measure = "East"
                Else
                    m_strIncrease2Measure = "East"
                    m_strDecrease2Measure = "West"
                End If
            End If
        End If

        ' Sinuosity is measure length over straight-line end distance: for the example above, 1000
        ' / 824.6 ≈ 1.21. Coincident ends would divide by zero, so a large fixed value is used
        ' instead.
        m_dEndsLen = ((m_dFromX - m_dToX) ^ 2 + (m_dFromY - m_dToY) ^ 2) ^ 0.5
        If m_dEndsLen = 0 Then
            m_dSinuosity = 10000000
        Else
            m_dSinuosity = m_dMeasureLen / m_dEndsLen
        End If

        ' Because the decrease direction is always the opposite of the increase direction,
        ' cboDirection1 always receives East or North and cboDirection2 West or South. Sorting by
        ' ascending measure only when measure grows east or north lists cross streets west-to-east
        ' or south-to-north either way.
        If m_strIncreaseMeasure = "East" Or m_strIncreaseMeasure = "North" Then
            m_bSortOrder = True
            cboDirection1.Text = m_strIncreaseMeasure
            cboDirection2.Text = m_strDecreaseMeasure
        Else
            m_bSortOrder = False
            cboDirection1.Text = m_strDecreaseMeasure
            cboDirection2.Text = m_strIncreaseMeasure
        End If

        ' The same filter object is reused for the pair-limit layer, which identifies the route by
        ' fldRID rather than fldRoute.
        pQueryFilter.WhereClause = fldRID & " = '" & Replace(m_strRoute, "'", "''") & "'"
        pQueryFilter.SubFields = fldRID & ", " & fldMeasure & ", " & fldCross_Street & ", " & fldPair_Clarify
        ' The filter is cast to IQueryFilterDefinition because the ORDER BY clause can only be set
        ' there as a postfix clause.
        Dim pTableSort As IQueryFilterDefinition = pQueryFilter
        If m_bSortOrder = True Then
            pTableSort.PostfixClause = "ORDER BY " & fldRID & ", " & fldMeasure & ", " & fldCross_Street & ", " & fldPair_Clarify
        Else
            pTableSort.PostfixClause = "ORDER BY " & fldRID & ", " & fldMeasure & " DESC, " & fldCross_Street & ", " & fldPair_Clarify
        End If
        pFCursor = m_FLPairLimit1.Search(pQueryFilter, True)

        iCross_Street = pFCursor.FindField(fldCross_Street)
        iPair_Clarify = pFCursor.FindField(fldPair_Clarify)
        iPair_Spread = pFCursor.FindField(fldPair_Spread)

        pFeature = pFCursor.NextFeature()
        cboCrossStreet1.BeginUpdate()
        cboCrossStreet2.BeginUpdate()
        cboCrossStreet1.Items.Clear()
        cboCrossStreet2.Items.Clear()

        Do Until pFeature Is Nothing

            ' A non-blank clarifier is appended in parentheses to tell apart cross streets with
            ' the same name, e.g. "ELM ST (N)". Both lists receive identical items.
            If pFeature.Value(iPair_Clarify) > " " Then
                cboCrossStreet1.Items.Add(pFeature.Value(iCross_Street) & " (" & pFeature.Value(iPair_Clarify) & ")")
                cboCrossStreet2.Items.Add(pFeature.Value(iCross_Street) & " (" & pFeature.Value(iPair_Clarify) & ")")
            Else
                cboCrossStreet1.Items.Add(pFeature.Value(iCross_Street))
                cboCrossStreet2.Items.Add(pFeature.Value(iCross_Street))
            End If

            pFeature = pFCursor.NextFeature()
        Loop

        cboCrossStreet1.EndUpdate()
        cboCrossStreet2.EndUpdate()

        Marshal.ReleaseComObject(pFCursor)

        ' The first limit defaults to the first cross street and the second to the last, so the
        ' default selection spans the whole ordered route.
        If cboCrossStreet1.Items.Contains(m_strLimit1_Street_Name) Then
            cboCrossStreet1.Text = m_strLimit1_Street_Name
        ElseIf cboCrossStreet1.Items.Count > 0 Then
            cboCrossStreet1.Text = cboCrossStreet1.Items.Item(0)
            m_strLimit1_Street_Name = cboCrossStreet1.Text
        End If
        If cboCrossStreet2.Items.Contains(m_strLimit2_Street_Name) Then
            cboCrossStreet2.Text = m_strLimit2_Street_Name
        ElseIf cboCrossStreet2.Items.Count > 0 Then
            cboCrossStreet2.Text = cboCrossStreet2.Items.Item(cboCrossStreet2.Items.Count - 1)
            m_strLimit2_Street_Name = cboCrossStreet2.Text
        End If

        m_bCrossStreetUpdate = False

    End Sub

    ''' <summary>
    ''' In Miles mode the value is multiplied by 5280 (0.5 miles gives 2640 feet); otherwise it is
    ''' taken as feet. The stored distance text keeps the value as entered, not converted.
    ''' </summary>
    Private Sub GetOffset1()
        Const MILE_TO_FEET As Decimal = 5280
        If cboUnits.Text = "Miles" Then
            m_dLimit1_Offset = CType(nbxDistance1.Value * MILE_TO_FEET, Double)
        Else
            m_dLimit1_Offset = nbxDistance1.Value
        End If
        m_strLimit1_Distance = nbxDistance1.Value.ToString()
    End Sub

    ''' <summary>
    ''' Mirrors GetOffset1 for the second limit, using nbxDistance2 and the same units box.
    ''' </summary>
    Private Sub GetOffset2()
        Const MILE_TO_FEET As Decimal = 5280
        If cboUnits.Text = "Miles" Then
            m_dLimit2_Offset = CType(nbxDistance2.Value * MILE_TO_FEET, Double)
        Else
            m_dLimit2_Offset = nbxDistance2.Value
        End If
        m_strLimit2_Distance = nbxDistance2.Value.ToString()
    End Sub

End Class
