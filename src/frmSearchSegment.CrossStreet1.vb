' Works out where the first limit of a searched segment falls along the current route, based on
' the cross street picked in cboCrossStreet1 and the direction and distance entered for that
' limit. It reads one matching pair-limit feature from m_FLPairLimit1 and stores its angle, names,
' link and spread in class fields, along with its measure as a string. It then decides whether the
' offset is subtracted or added. That choice depends on m_dSinuosity, on cboDirection1 and, for
' winding routes, on the feature's location angle. The resulting measure is clamped to
' m_dMinMeasure..m_dMaxMeasure, nbxDistance1 is shrunk by any overrun, and the offset-measure and
' segment-length boxes are refreshed in feet and miles using the second limit's current values.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports System.Math
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms


Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    Private Sub GetCrossStreet1()

        ' Skips work while the form is still loading or while m_bCrossStreetUpdate is set, so that
        ' filling controls programmatically does not trigger a lookup.
        If m_FormLoaded = False Then Exit Sub
        If m_bCrossStreetUpdate Then Exit Sub

        ' GetOffset1 is called before m_dLimit1_Offset is read in the measure calculations below.
        GetOffset1()

        Dim queryFilter As IQueryFilter = New QueryFilter

        ' A cross street shown as "Name (Clarify)" is split at the parenthesis: for example "Main
        ' St (North)" gives a cross street of "Main St" and a pair clarify of "North". Only the
        ' text between the first and second "(" is used for the clarify value. Single quotes are
        ' doubled so names such as O'Neil do not break the SQL string.
        If cboCrossStreet1.Text.Contains("(") Then
            queryFilter.WhereClause = _
                fldRID & " = '" & Replace(m_strRoute, "'", "''") & _
                "' AND " & fldCross_Street & _
                " = '" & Trim(cboCrossStreet1.Text.Split("(")(0)).Replace("'", "''") & _
                "' AND " & fldPair_Clarify & _
                " = '" & Replace(Trim(cboCrossStreet1.Text.Split("(")(1)), ")", "").Replace("'", "''") & _
                "'"
        Else
            ' Without a parenthesis, the match requires the pair clarify field to hold a single
            ' space rather than be empty or null.
            queryFilter.WhereClause = _
                fldRID & " = '" & Replace(m_strRoute, "'", "''") & _
                "' AND " & fldCross_Street & _
                " = '" & Trim(cboCrossStreet1.Text.Split("(")(0)).Replace("'", "''") & _
                "' AND " & fldPair_Clarify & _
                " = ' '"
        End If

        ' Limits the fetched columns to the ones read below, plus the route ID used in the filter.
        queryFilter.SubFields = _
            fldRID & ", " & _
            fldMeasure & ", " & _
            fldLoc_Angle & ", " & _
            fldPair_Names & ", " & _
            fldX_Y_Link & ", " & _
            fldX_Y_Pair_Names & ", " & _
            fldX_Y_Route_Name & ", " & _
            fldPair_Spread

        ' A recycling cursor reuses one feature object per NextFeature call. That is fine here
        ' because only the first matching feature is read and its values are copied into fields at
        ' once.
        Dim FCursor As IFeatureCursor = m_FLPairLimit1.Search(queryFilter, True)

        ' The field indexes are kept in class-level variables, so other code in the form that
        ' reads them sees the indexes from this cursor's field list.
        iLoc_Angle = FCursor.FindField(fldLoc_Angle)
        iPair_Names = FCursor.FindField(fldPair_Names)
        iX_Y_Link = FCursor.FindField(fldX_Y_Link)
        iX_Y_Pair_Names = FCursor.FindField(fldX_Y_Pair_Names)
        iX_Y_Route_Name = FCursor.FindField(fldX_Y_Route_Name)
        iMeasure = FCursor.FindField(fldMeasure)
        iPair_Spread = FCursor.FindField(fldPair_Spread)

        Dim pFeature As IFeature = FCursor.NextFeature

        ' When no feature matches, the m_strLimit1_* and m_dLimit1_* fields keep whatever values
        ' they held before. The calculations below then run on those earlier values.
        If Not (pFeature) Is Nothing Then
            m_dLimit1_Loc_Angle = pFeature.Value(iLoc_Angle)
            m_strLimit1_Pair_Names = pFeature.Value(iPair_Names)
            m_strLimit1_X_Y_Link = pFeature.Value(iX_Y_Link)
            m_strLimit1_X_Y_Pair_Names = pFeature.Value(iX_Y_Pair_Names)
            m_strLimit1_X_Y_Route_Name = pFeature.Value(iX_Y_Route_Name)
            m_strLimit1_Pair_Measure = pFeature.Value(iMeasure).ToString

            Me.nbxPairMeasure1Feet.Value = CDbl(m_strLimit1_Pair_Measure)

            ' Converts feet to miles at 5280 feet per mile, so a measure of 2640 shows as 0.5.
            Me.nbxPairMeasure1Miles.Value = Round(CDbl(m_strLimit1_Pair_Measure) / 5280, 8)

            m_dLimit1_Pair_Spread = pFeature.Value(iPair_Spread)

        End If
        ' Frees the COM cursor right away rather than waiting for garbage collection, which would
        ' otherwise keep the geodatabase cursor open.
        ReleaseComObject(FCursor)

        ' On a nearly straight route (sinuosity up to 1.1), the direction list holds measure-based
        ' choices. With pair measure 1000, offset 200 and a range of 0..5000, a decreasing choice
        ' gives a measure of 800 and a max offset of 1000. Any other choice gives 1200 and 4000.
        If m_dSinuosity <= 1.1 Then
            If cboDirection1.Text = m_strDecreaseMeasure Or _
                    cboDirection1.Text = m_strDecrease2Measure Then
                m_dLimit1_Multiplier = -1
                m_strLimit1_Measure = _
                    CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
            Else
                m_dLimit1_Multiplier = 1
                m_strLimit1_Measure = _
                    CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
            End If
        Else
            ' On a winding route, the location angle picks a 45-degree band, and each band names
            ' two compass directions that move toward lower measures. Every other direction text,
            ' including an empty one, falls into the increasing branch.
            If m_dLimit1_Loc_Angle < 0 Then
                If cboDirection1.Text = "North" Or _
                        cboDirection1.Text = "East" Then
                    ' Multiplier -1 means the offset runs toward the route start, so the largest
                    ' allowed offset is the distance from the pair measure back to m_dMinMeasure.
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    ' Multiplier 1 means the offset runs toward the route end, so the largest
                    ' allowed offset is the distance from the pair measure up to m_dMaxMeasure.
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 0 And m_dLimit1_Loc_Angle < 45 Then
                If cboDirection1.Text = "North" Or _
                        cboDirection1.Text = "West" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 45 And m_dLimit1_Loc_Angle < 90 Then
                If cboDirection1.Text = "West" Or _
                        cboDirection1.Text = "North" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 90 And m_dLimit1_Loc_Angle < 135 Then
                If cboDirection1.Text = "West" Or _
                        cboDirection1.Text = "South" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 135 And m_dLimit1_Loc_Angle < 180 Then
                If cboDirection1.Text = "South" Or _
                        cboDirection1.Text = "West" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 180 And m_dLimit1_Loc_Angle < 225 Then
                If cboDirection1.Text = "South" Or _
                        cboDirection1.Text = "East" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 225 And m_dLimit1_Loc_Angle < 270 Then
                If cboDirection1.Text = "East" Or _
                        cboDirection1.Text = "South" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 270 And m_dLimit1_Loc_Angle < 315 Then
                If cboDirection1.Text = "East" Or _
                        cboDirection1.Text = "North" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 315 And m_dLimit1_Loc_Angle < 360 Then
                If cboDirection1.Text = "North" Or _
                        cboDirection1.Text = "East" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            ElseIf m_dLimit1_Loc_Angle >= 360 Then
                If cboDirection1.Text = "North" Or _
                        cboDirection1.Text = "West" Then
                    m_dLimit1_Multiplier = -1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset * -1)
                    m_dMaxOffset1 = CDbl(m_strLimit1_Pair_Measure) - m_dMinMeasure
                Else
                    m_dLimit1_Multiplier = 1
                    m_strLimit1_Measure = _
                        CDbl(m_strLimit1_Pair_Measure) + (m_dLimit1_Offset)
                    m_dMaxOffset1 = m_dMaxMeasure - CDbl(m_strLimit1_Pair_Measure)
                End If
            End If
        End If

        Dim dOver As Double = 0

        ' The max offset label follows the unit selection: 4 decimals in feet, or 8 decimals in
        ' miles after dividing by 5280.
        If cboUnits.Text = "Feet" Then
            lblMaxOffset1.Text = Round(m_dMaxOffset1, 4).ToString
        Else
            lblMaxOffset1.Text = Round(m_dMaxOffset1 / 5280, 8).ToString
        End If

        ' A measure below the route start is pinned to m_dMinMeasure, and the entered distance is
        ' cut by the overrun. With a minimum of 0 and a measure of -150, dOver is -150, so a
        ' distance of 500 feet becomes 350.
        If CDbl(m_strLimit1_Measure) < m_dMinMeasure Then
            dOver = CDbl(m_strLimit1_Measure) - m_dMinMeasure
            m_strLimit1_Measure = CStr(m_dMinMeasure)
            If cboUnits.Text = "Feet" Then
                Me.nbxDistance1.Value = Round(Me.nbxDistance1.Value + dOver, 4)
            Else
                ' In miles, the distance is converted to feet, adjusted by the overrun in feet,
                ' and converted back.
                Me.nbxDistance1.Value = Round(((Me.nbxDistance1.Value * 5280) + dOver) / 5280, 8)
            End If
        End If

        ' For an overrun past the end, dOver is again negative: with a maximum of 5000 and a
        ' measure of 5300 it is -300, which reduces the distance by 300 feet.
        If CDbl(m_strLimit1_Measure) > m_dMaxMeasure Then
            dOver = m_dMaxMeasure - CDbl(m_strLimit1_Measure)
            m_strLimit1_Measure = CStr(m_dMaxMeasure)
            If cboUnits.Text = "Feet" Then
                Me.nbxDistance1.Value = Round(Me.nbxDistance1.Value + dOver, 4)
            Else
                Me.nbxDistance1.Value = Round(((Me.nbxDistance1.Value * 5280) + dOver) / 5280, 8)
            End If
        End If

        ' A zero max offset means the cross street sits at the route end the offset would run
        ' toward, so the distance box is disabled.
        If m_dMaxOffset1 = 0 Then
            Me.nbxDistance1.Enabled = False
        Else
            Me.nbxDistance1.Enabled = True
        End If

        ' m_strLimit1_Measure holds a number as text, so CDbl is used wherever it is compared or
        ' displayed.
        Me.nbxOffsetMeasure1Feet.Value = CDbl(m_strLimit1_Measure)

        Me.nbxOffsetMeasure1Miles.Value = Round(CDbl(m_strLimit1_Measure) / 5280, 8)

        ' The segment length is the absolute gap between the two offset measures, so the order of
        ' the limits does not matter. Each measure is rounded to 4 places first: limits at 1200
        ' and 3840 give 2640 feet.
        Me.nbxMeasureLengthFeet.Value = _
            Round(Abs(Round(nbxOffsetMeasure1Feet.Value, 4) - _
            Round(nbxOffsetMeasure2Feet.Value, 4)), 4)

        ' The miles length comes from the miles boxes rather than from the feet length, so it can
        ' differ from the feet value divided by 5280 in the last rounded digit.
        Me.nbxMeasureLengthMiles.Value = _
                Round(Abs(Me.nbxOffsetMeasure1Miles.Value - Me.nbxOffsetMeasure2Miles.Value), 8)

    End Sub

End Class
