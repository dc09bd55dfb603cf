' Works out the second limit of a route segment from a chosen cross street, a travel direction and
' an offset distance. GetCrossStreet2 finds the matching cross-street pair record on the current
' route in m_FLPairLimit2 and copies its fields into the form-level Limit2 fields. It then picks
' the sign of the offset, clamps the resulting measure between m_dMinMeasure and m_dMaxMeasure,
' and writes the results to the numeric boxes. It reads m_strRoute, m_dSinuosity and the route's
' min and max measures, and the segment length also uses the first limit's offset measure boxes.
Option Strict On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices

Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

#Region "ComboBox_Cross_Street_2"
    Private Sub GetCrossStreet2()
        ' Does nothing until the form has loaded, or while m_bCrossStreetUpdate is set, so that
        ' partly filled controls are never used for a lookup.
        If m_FormLoaded = False Then Exit Sub
        If m_bCrossStreetUpdate Then Exit Sub

        ' Measures are handled in feet, so a distance in miles is scaled first; for example, 0.5
        ' miles becomes an offset of 2640.
        If cboUnits.Text = "Miles" Then
            m_dLimit2_Offset = CDbl(nbxDistance2.Value * 5280)
        Else
            m_dLimit2_Offset = CDbl(nbxDistance2.Value)
        End If

        Dim pQF As IQueryFilter
        pQF = New QueryFilterClass
        ' A combo entry such as "Name (Q)" is split on "(": the trimmed first part is matched
        ' against the cross street and the second part, with ")" removed, against the pair-clarify
        ' field. Single quotes are doubled so that names containing an apostrophe stay inside
        ' their SQL literals.
        If cboCrossStreet2.Text.Contains("(") Then
            pQF.WhereClause = fldRID & " = '" & Replace(m_strRoute, "'", "''") & "'" &
                              " AND " & fldCross_Street & " = '" & Replace(Trim(cboCrossStreet2.Text.Split(CChar("("))(0)), "'", "''") & "'" &
                              " AND " & fldPair_Clarify & " = '" & Replace(Replace(Trim(cboCrossStreet2.Text.Split(CChar("("))(1)), ")", ""), "'", "''") & "'"
        Else
            ' Entries without a parenthesis match records whose pair-clarify value is a single
            ' space.
            pQF.WhereClause = fldRID & " = '" & Replace(m_strRoute, "'", "''") & "'" &
                              " AND " & fldCross_Street & " = '" & Replace(Trim(cboCrossStreet2.Text.Split(CChar("("))(0)), "'", "''") & "'" &
                              " AND " & fldPair_Clarify & " = ' '"
        End If

        ' Limits the query to the fields read below, so the field indexes are looked up on the
        ' cursor rather than on the layer.
        pQF.SubFields = fldRID & ", " & fldMeasure & ", " & fldLoc_Angle & ", " & fldPair_Names & ", " & fldX_Y_Link & ", " & fldX_Y_Pair_Names & ", " & fldX_Y_Route_Name & ", " & fldPair_Spread

        ' A recycling cursor reuses one feature object between NextFeature calls, so each value is
        ' copied out at once.
        Dim pFCursor1 As IFeatureCursor = m_FLPairLimit2.Search(pQF, True)
        iLoc_Angle = pFCursor1.FindField(fldLoc_Angle)
        iPair_Names = pFCursor1.FindField(fldPair_Names)
        iX_Y_Link = pFCursor1.FindField(fldX_Y_Link)
        iX_Y_Pair_Names = pFCursor1.FindField(fldX_Y_Pair_Names)
        iX_Y_Route_Name = pFCursor1.FindField(fldX_Y_Route_Name)
        iMeasure = pFCursor1.FindField(fldMeasure)
        iPair_Spread = pFCursor1.FindField(fldPair_Spread)
        ' Only the first matching record is used. If there is no match, the Limit2 fields keep
        ' their earlier values, and the code below works from those.
        Dim pFeat As IFeature = pFCursor1.NextFeature
        If Not pFeat Is Nothing Then
            m_dLimit2_Loc_Angle = CDbl(pFeat.Value(iLoc_Angle))
            m_strLimit2_Pair_Names = CStr(pFeat.Value(iPair_Names))
            m_strLimit2_X_Y_Link = CStr(pFeat.Value(iX_Y_Link))
            m_strLimit2_X_Y_Pair_Names = CStr(pFeat.Value(iX_Y_Pair_Names))
            m_strLimit2_X_Y_Route_Name = CStr(pFeat.Value(iX_Y_Route_Name))
            m_strLimit2_Pair_Measure = pFeat.Value(iMeasure).ToString

            ' Shows the pair's own measure in feet and in miles, rounded to 8 decimals.
            nbxPairMeasure2Feet.Value = CDec(CDbl(m_strLimit2_Pair_Measure))
            nbxPairMeasure2Miles.Value = CDec(Math.Round(CDbl(m_strLimit2_Pair_Measure) / 5280, 8))

            m_dLimit2_Pair_Spread = CDbl(pFeat.Value(iPair_Spread))
        End If
        ' Releases the COM cursor straight away instead of waiting for garbage collection.
        Marshal.ReleaseComObject(pFCursor1)


        ' Routes with a sinuosity of 1.1 or less take the measure-direction labels. More winding
        ' routes use compass directions, read against the pair's location angle.
        If m_dSinuosity <= 1.1 Then
            'use the local minor road routine
            If cboDirection2.Text = m_strDecreaseMeasure Or cboDirection2.Text = m_strDecrease2Measure Then
                ' A multiplier of -1 means the offset runs toward lower measures, so the largest
                ' usable offset is the distance back to the route's minimum. For example, a pair
                ' measure of 1000, an offset of 300 and a minimum of 0 give a measure of 700 and a
                ' max offset of 1000.
                m_dLimit2_Multiplier = -1.0
                m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                'Max Offset Distance
                m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
            Else
                m_dLimit2_Multiplier = 1.0
                ' Any other direction moves toward higher measures, so the max offset is the
                ' remaining distance up to the route's maximum measure.
                m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                'Max Offset Distance
                m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
            End If
        Else 'use interstate/highway routine
            ' The angle is split into 45-degree bands. In each band, the two compass directions
            ' tested point toward decreasing measure, and every other direction increases it.
            ' Negative angles and the 315–360 band share North/East, while 0–45 and 360 or more
            ' share North/West.
            If m_dLimit2_Loc_Angle < 0 Then 'OID_90_ZZZ_XXXX_Y
                If cboDirection2.Text = "North" Or cboDirection2.Text = "East" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 0 And m_dLimit2_Loc_Angle < 45 Then 'OID_0_SEC_YYYY_Y
                ' In the 0–45 band, North or West subtracts the offset.
                If cboDirection2.Text = "North" Or cboDirection2.Text = "West" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 45 And m_dLimit2_Loc_Angle < 90 Then 'OID_45_SEC_YYYY_Y
                If cboDirection2.Text = "West" Or cboDirection2.Text = "North" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 90 And m_dLimit2_Loc_Angle < 135 Then 'OID_90_SEC_ZZZZ_Y
                ' From 90 up to 135 degrees, West or South decreases the measure.
                If cboDirection2.Text = "West" Or cboDirection2.Text = "South" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 135 And m_dLimit2_Loc_Angle < 180 Then 'OID_135_SEC_ZZZZ_Y
                If cboDirection2.Text = "South" Or cboDirection2.Text = "West" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 180 And m_dLimit2_Loc_Angle < 225 Then 'OID_180_SEC_YYYY-Y
                If cboDirection2.Text = "South" Or cboDirection2.Text = "East" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 225 And m_dLimit2_Loc_Angle < 270 Then 'OID_225_SEC_YYYY-Y
                ' From 225 up to 270 degrees, East or South decreases the measure.
                If cboDirection2.Text = "East" Or cboDirection2.Text = "South" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 270 And m_dLimit2_Loc_Angle < 315 Then 'OID_270_SEC_YYYY-Y
                If cboDirection2.Text = "East" Or cboDirection2.Text = "North" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 315 And m_dLimit2_Loc_Angle < 360 Then ' *OID_315_SEC_YYYY-Y
                If cboDirection2.Text = "North" Or cboDirection2.Text = "East" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            ElseIf m_dLimit2_Loc_Angle >= 360 Then 'OID_1_SEC_YYYY-Y
                ' Angles of 360 or more are handled the same way as the 0–45 band.
                If cboDirection2.Text = "North" Or cboDirection2.Text = "West" Then
                    m_dLimit2_Multiplier = -1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + (m_dLimit2_Offset * -1))

                    'Max Offset Distance
                    m_dMaxOffset2 = CDbl(m_strLimit2_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit2_Multiplier = 1.0
                    m_strLimit2_Measure = CStr(CDbl(m_strLimit2_Pair_Measure) + m_dLimit2_Offset)

                    'Max Offset Distance
                    m_dMaxOffset2 = m_dMaxMeasure - CDbl(m_strLimit2_Pair_Measure)
                End If
            End If
        End If

        ' dDifference holds how far the raw measure overshoots a route bound. It is negative in
        ' both cases, so adding it shortens the distance box.
        Dim dDifference As Double = 0.0

        If cboUnits.Text = "Feet" Then
            ' Shows the max offset in the unit currently chosen, with miles given to 8 decimals.
            lblMaxOffset2.Text = Math.Round(m_dMaxOffset2, 4).ToString
        Else
            lblMaxOffset2.Text = Math.Round((m_dMaxOffset2 / 5280), 8).ToString
        End If

        ' Below the minimum: with a pair measure of 1000, a decreasing offset of 1300 and a
        ' minimum of 0, dDifference is -300. The measure is clamped to 0 and a distance of 1300
        ' feet becomes 1000.
        If CDbl(m_strLimit2_Measure) < m_dMinMeasure Then
            dDifference = CDbl(m_strLimit2_Measure) - m_dMinMeasure
            m_strLimit2_Measure = CStr(m_dMinMeasure)
            If cboUnits.Text = "Feet" Then
                nbxDistance2.Value = CDec(Math.Round(CDbl(nbxDistance2.Value) + dDifference, 4))
            Else
                ' In miles, the distance is turned into feet, corrected and turned back. For
                ' example, 0.5 miles is 2640 feet, and a correction of -640 gives 2000/5280, or
                ' about 0.37878788.
                nbxDistance2.Value = CDec(Math.Round((CDbl(nbxDistance2.Value * 5280) + dDifference) / 5280, 8))
            End If
        End If
        ' Above the maximum, the measure is clamped to m_dMaxMeasure and the distance box is
        ' reduced in the same way.
        If CDbl(m_strLimit2_Measure) > m_dMaxMeasure Then
            dDifference = m_dMaxMeasure - CDbl(m_strLimit2_Measure)
            m_strLimit2_Measure = CStr(m_dMaxMeasure)
            If cboUnits.Text = "Feet" Then
                nbxDistance2.Value = CDec(Math.Round(CDbl(nbxDistance2.Value) + dDifference, 4))
            Else
                nbxDistance2.Value = CDec(Math.Round((CDbl(nbxDistance2.Value * 5280) + dDifference) / 5280, 8))
            End If
        End If

        ' A max offset of zero means the pair sits at the route's end in the chosen direction, so
        ' the distance box is disabled.
        If m_dMaxOffset2 = 0.0 Then
            nbxDistance2.Enabled = False
        Else
            nbxDistance2.Enabled = True
        End If

        ' The clamped offset measure is shown in both units, with miles to 8 decimals.
        nbxOffsetMeasure2Feet.Value = CDec(CDbl(m_strLimit2_Measure))
        nbxOffsetMeasure2Miles.Value = CDec(Math.Round(CDbl(m_strLimit2_Measure) / 5280, 8))

        ' The segment length is the absolute gap between the two limits' offset measures. Feet
        ' values are rounded to 4 decimals first, while the miles values are subtracted as they
        ' stand.
        nbxMeasureLengthFeet.Value = Math.Abs(Math.Round(nbxOffsetMeasure1Feet.Value, 4) - Math.Round(nbxOffsetMeasure2Feet.Value, 4))
        nbxMeasureLengthMiles.Value = Math.Abs(nbxOffsetMeasure1Miles.Value - nbxOffsetMeasure2Miles.Value)

    End Sub

#End Region

End Class
