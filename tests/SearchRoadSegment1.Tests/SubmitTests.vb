Imports ArcMap
Imports ESRI.ArcGIS.Carto
Imports Xunit

''' <summary>
''' Dispose closes the search windows after each test, so a window hidden by one Submit is not left
''' for the next test.
''' </summary>
Public Class SubmitTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ArcMapSession.CloseWindows()
    End Sub

    ''' <summary>CEDAR ST (12000) to 60 feet west of PALM DR (S) (25060) on 10TH AVE PVERD.</summary>
    Private Shared Function ChooseSegment() As frmSearchSegment
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        window.cboUnits.SelectedItem = "Feet"
        window.cboCrossStreet1.SelectedItem = "CEDAR ST"
        window.cboCrossStreet2.SelectedItem = "PALM DR (S)"
        window.nbxDistance2.Value = 60D
        Return window
    End Function

    <Fact>
    Public Sub SubmitStoresTheSegmentCentresTheViewOnItAndSnapsTheScale()
        Dim app As MxApplication = ArcMapSession.Start()
        Dim window As frmSearchSegment = ChooseSegment()
        Dim refreshes As Integer = 0
        ' Counting Refreshed events shows whether Submit redrew the map.
        AddHandler app.MxDocument.Map.Refreshed, Sub(sender, e) refreshes += 1
        window.cmdSubmit.PerformClick()

        ' A successful Submit hides the window.
        Assert.False(window.Visible)
        Assert.True(refreshes > 0)
        Dim row As ESRI.ArcGIS.Geodatabase.IRow = ArcMapSession.StoredSegment()
        ' Limit 2 is stored as 25000, which is PALM DR (S) at 25060 less 60 feet west. The street,
        ' its clarifier S and the direction W are stored in separate fields.
        Assert.Equal(12000.0, ArcMapSession.Stored(row, "LIMIT1_MEASURE"))
        Assert.Equal(25000.0, ArcMapSession.Stored(row, "LIMIT2_MEASURE"))
        Assert.Equal("PALM DR", ArcMapSession.Stored(row, "LIMIT2_STREET_NAME"))
        Assert.Equal("S", ArcMapSession.Stored(row, "LIMIT2_PAIR_CLARIFY"))
        Assert.Equal("W", ArcMapSession.Stored(row, "LIMIT2_DIRECTION"))
        Assert.Equal("Feet", ArcMapSession.Stored(row, "LIMIT2_UNITS"))
        ' Limit 1's point is stored as X, Y and route name, each in braces.
        Assert.Equal("{7045591.7155}{2177354.2514}{10TH AVE PVERD}", ArcMapSession.Stored(row, "LIMIT1_X_Y_ROUTE_NAME"))
        ' Centred on the envelope of the line from CEDAR ST to measure 25000 (at PALM DR (N)).
        Dim view As ESRI.ArcGIS.Display.DisplayTransformation = app.MxDocument.Map.Transformation
        Assert.Equal((7045591.7155 + 7058582.7622) / 2, view.CenterX, 3)
        ' Without Rotate, the view keeps a rotation of 0 and the scale snaps to 18000.
        Assert.Equal(0.0, view.Rotation)
        Assert.Equal(18000.0, app.MxDocument.Map.MapScale)

        ' Restarting on the same workspace and reopening must restore the stored choices. The
        ' length is 25000 - 12000 = 13000 feet.
        ArcMapSession.Restart(Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE"))
        Dim reopened As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        Assert.Equal("CEDAR ST", reopened.cboCrossStreet1.Text)
        Assert.Equal("PALM DR (S)", reopened.cboCrossStreet2.Text)
        Assert.Equal(13000D, reopened.nbxMeasureLengthFeet.Value)
    End Sub

    <Fact>
    Public Sub RotateTurnsTheViewAlongTheSegment()
        Dim app As MxApplication = ArcMapSession.Start()
        Dim window As frmSearchSegment = ChooseSegment()
        window.chkRotate.Checked = True
        window.cmdSubmit.PerformClick()
        ' The rectangle's long side runs at azimuth 87.9; a view wider than tall turns by it less 90.
        Assert.Equal(357.886, app.MxDocument.Map.Transformation.Rotation, 3)
        ' With the view rotated, the scale snaps to 24000 instead of 18000.
        Assert.Equal(24000.0, app.MxDocument.Map.MapScale)
    End Sub

    <Fact>
    Public Sub AZeroLengthSegmentIsNotSubmitted()
        Dim app As MxApplication = ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        ' BUCK BLVD is also the default cross street 1, so both limits fall at one place and the
        ' segment has no length.
        window.cboCrossStreet2.SelectedItem = "BUCK BLVD"
        Dim refreshes As Integer = 0
        AddHandler app.MxDocument.Map.Refreshed, Sub(sender, e) refreshes += 1
        window.cmdSubmit.PerformClick()
        ' Nothing must be submitted: the window stays open, the map is not refreshed and the
        ' stored row still names OLIVE LAKE BLVD.
        Assert.True(window.Visible)
        Assert.Equal(0, refreshes)
        Assert.Equal("OLIVE LAKE BLVD", ArcMapSession.Stored(ArcMapSession.StoredSegment(), "LIMIT2_STREET_NAME"))
    End Sub

    <Fact>
    Public Sub ASegmentInAGapOfTheRouteGivesTheLocationError()
        Dim app As MxApplication = ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        window.cboUnits.SelectedItem = "Feet"
        window.cboPrimaryRoads.SelectedItem = "MAIN ST"
        ' MAIN ST CNTRL has no line between measures 6000 and 6500.
        window.cboCrossStreet1.SelectedItem = "CEDAR ST"
        ' Distances of 1100 and 1800 feet from the two cross streets place the segment in that
        ' gap.
        window.nbxDistance1.Value = 1100D
        window.cboCrossStreet2.SelectedItem = "ELM ST"
        window.nbxDistance2.Value = 1800D
        ' The scale is saved so the test can show that the failed Submit did not zoom the map.
        Dim scale As Double = app.MxDocument.Map.MapScale
        Dim messages As List(Of String) = ArcMapSession.ClosingMessageBoxes(Sub() window.cmdSubmit.PerformClick())
        Assert.Equal({"Location Error: Line is Zero Length and in a Gap." & vbNewLine & "Please expand the road segment length."}, messages)
        Assert.Equal(scale, app.MxDocument.Map.MapScale)
    End Sub

    <Fact>
    Public Sub ARouteThatSearchRoutesLacksGivesInvalidRoute()
        ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        Dim routes As ILayer = ArcMapSession.FocusMapLayer("Search Routes")
        ' The definition expression hides the default route from Search Routes, so the route the
        ' window holds is no longer found there.
        CType(routes, IFeatureLayerDefinition2).DefinitionExpression = "ROUTE_NAME <> '10TH AVE PVERD'"
        Dim messages As List(Of String) = ArcMapSession.ClosingMessageBoxes(Sub() window.cmdSubmit.PerformClick())
        Assert.Equal({"Invalid Route!  Please select a new Route."}, messages)
    End Sub

End Class
