Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test opens a new ArcMap on a fresh workspace, picks the units and checks what the search
''' window derives from the sample roads as its combos and boxes change.
''' </summary>
Public Class ChoosingSegmentTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class after each test, so closing every open form here keeps one test's
    ''' windows from receiving the next test's searches.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ArcMapSession.CloseWindows()
    End Sub

    ''' <summary>The search window of a new ArcMap, on the stored 10TH AVE PVERD segment.</summary>
    Private Shared Function OpenWindow(ByVal units As String) As frmSearchSegment
        ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        ' Units are chosen first so that every distance and measure the test sets or reads is in
        ' that unit.
        window.cboUnits.SelectedItem = units
        Return window
    End Function

    Private Shared Function Items(ByVal combo As ComboBox) As String()
        Return combo.Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub PickingAPrimaryRoadRefillsTheRoutesAndTintsABoxOfSeveral()
        Dim window As frmSearchSegment = OpenWindow("Miles")
        window.cboPrimaryRoads.SelectedItem = "MAIN ST"
        ' MAIN ST has two routes and gets the tinted list, while CANYON RD has one and gets the
        ' plain one.
        Assert.Equal({"MAIN ST CNTRL", "MAIN ST NRTH"}, Items(window.cboRoutes))
        Assert.Equal(Color.PowderBlue, window.cboRoutes.BackColor)
        window.cboPrimaryRoads.SelectedItem = "CANYON RD"
        Assert.Equal({"CANYON RD MTNS"}, Items(window.cboRoutes))
        ' FromArgb is used because Color equality also compares whether a color is named, so
        ' Color.White would not equal an unnamed white.
        Assert.Equal(Color.FromArgb(255, 255, 255), window.cboRoutes.BackColor)
    End Sub

    <Fact>
    Public Sub PickingARouteRefillsTheCrossStreetsTowardNorthAndSetsTheDirections()
        Dim window As frmSearchSegment = OpenWindow("Miles")
        window.cboPrimaryRoads.SelectedItem = "MAIN ST"
        window.cboRoutes.SelectedItem = "MAIN ST NRTH"
        ' Measures grow southward on this route, so the lists run from the highest measure down.
        Assert.Equal({"4TH ST", "3RD ST", "2ND ST", "1ST ST"}, Items(window.cboCrossStreet1))
        Assert.Equal(Items(window.cboCrossStreet1), Items(window.cboCrossStreet2))
        ' North is the direction away from 4TH ST, at the high end, and South the direction away
        ' from 1ST ST, so each offset runs outward from its limit.
        Assert.Equal("North", window.cboDirection1.Text)
        Assert.Equal("South", window.cboDirection2.Text)
        Assert.Equal("4TH ST", window.cboCrossStreet1.Text)
        Assert.Equal("1ST ST", window.cboCrossStreet2.Text)
        ' The length is the measure span between the two limits, 9000 feet from 4TH ST down to 1ST
        ' ST.
        Assert.Equal(9000D, window.nbxMeasureLengthFeet.Value)
    End Sub

    <Fact>
    Public Sub ALimitGivesItsPairAndOffsetMeasuresMaxOffsetAndLength()
        Dim window As frmSearchSegment = OpenWindow("Feet")
        Assert.Contains("PALM DR (N)", Items(window.cboCrossStreet2))
        window.cboCrossStreet2.SelectedItem = "PALM DR (S)"
        window.nbxDistance2.Value = 100D
        ' With PALM DR (S), the pair measure is 25060 and a 100-foot offset lowers it to 24960,
        ' which is 24960 / 5280 = 4.72727273 miles. The maximum offset is also 25060, the whole
        ' distance down to measure 0.
        Assert.Equal(25060D, window.nbxPairMeasure2Feet.Value)
        Assert.Equal(24960D, window.nbxOffsetMeasure2Feet.Value)
        Assert.Equal(4.72727273D, window.nbxOffsetMeasure2Miles.Value)
        Assert.Equal("25060", window.lblMaxOffset2.Text)
        ' The first offset measure is 4789.5547, so the length is 24960 - 4789.5547 = 20170.4453
        ' feet, or 3.8201601 miles.
        Assert.Equal(20170.4453D, window.nbxMeasureLengthFeet.Value)
        Assert.Equal(3.8201601D, window.nbxMeasureLengthMiles.Value)
    End Sub

    <Fact>
    Public Sub AnOffsetPastEitherEndIsHeldThereAndTheDistanceShrinksByTheOvershoot()
        Dim window As frmSearchSegment = OpenWindow("Feet")
        window.cboDirection1.SelectedItem = "West"
        window.nbxDistance1.Value = 5000D
        Assert.Equal(0D, window.nbxOffsetMeasure1Feet.Value)
        ' The first limit lies at 4789.5547, so going 5000 west is held at 0 and the distance
        ' drops by the 210.4453 overshoot.
        Assert.Equal(4789.5547D, window.nbxDistance1.Value)
        window.cboDirection2.SelectedItem = "East"
        window.nbxDistance2.Value = 5000D
        Assert.Equal(47356.8151D, window.nbxOffsetMeasure2Feet.Value)
        ' The second limit lies at 44356.8151, so 5000 east is held at the route end, 47356.8151,
        ' and the distance becomes 3000.
        Assert.Equal(3000D, window.nbxDistance2.Value)
    End Sub

    <Fact>
    Public Sub AZeroLengthTurnsBothLengthBoxesRed()
        Dim window As frmSearchSegment = OpenWindow("Feet")
        window.cboCrossStreet2.SelectedItem = "BUCK BLVD"
        ' BUCK BLVD as the second limit lands on the first limit's offset measure, so the length
        ' is 0.
        Assert.Equal(0D, window.nbxMeasureLengthFeet.Value)
        Assert.Equal(Color.Red, window.nbxMeasureLengthFeet.BackColor)
        Assert.Equal(Color.Red, window.nbxMeasureLengthMiles.BackColor)
        window.cboCrossStreet2.SelectedItem = "CEDAR ST"
        Assert.Equal(Color.FromArgb(255, 255, 225), window.nbxMeasureLengthMiles.BackColor)
    End Sub

    <Fact>
    Public Sub OnAWindingRouteTheAngleBandDecidesTheSign()
        Dim window As frmSearchSegment = OpenWindow("Feet")
        window.cboPrimaryRoads.SelectedItem = "CANYON RD"
        ' ELM ST lies where the route runs west (LOC_ANGLE 270): North lowers the measure there,
        ' although the route as a whole grows northward.
        window.cboCrossStreet1.SelectedItem = "ELM ST"
        window.cboDirection1.SelectedItem = "North"
        window.nbxDistance1.Value = 528D
        ' ELM ST is at measure 9500, so North gives 9500 - 528 = 8972 and South gives 9500 + 528 =
        ' 10028.
        Assert.Equal(8972D, window.nbxOffsetMeasure1Feet.Value)
        window.cboDirection1.SelectedItem = "South"
        Assert.Equal(10028D, window.nbxOffsetMeasure1Feet.Value)
    End Sub

    <Fact>
    Public Sub SwitchingUnitsConvertsBothDistancesAndMaxOffsets()
        Dim window As frmSearchSegment = OpenWindow("Miles")
        window.nbxDistance1.Value = 0.5D
        window.nbxDistance2.Value = 0.25D
        window.cboUnits.SelectedItem = "Feet"
        ' At 5280 feet to the mile, 0.5 mile is 2640 feet and 0.25 mile is 1320 feet.
        Assert.Equal(2640D, window.nbxDistance1.Value)
        Assert.Equal(1320D, window.nbxDistance2.Value)
        ' The maximum offset is the span from a limit to the route end it faces: 47356.8151 -
        ' 4789.5547 = 42567.2604 for the first limit and 44356.8151 down to 0 for the second. In
        ' miles these are 8.06198114 and 8.40091195.
        Assert.Equal("42567.2604", window.lblMaxOffset1.Text)
        Assert.Equal("44356.8151", window.lblMaxOffset2.Text)
        window.cboUnits.SelectedItem = "Miles"
        Assert.Equal(0.5D, window.nbxDistance1.Value)
        Assert.Equal("8.06198114", window.lblMaxOffset1.Text)
        Assert.Equal("8.40091195", window.lblMaxOffset2.Text)
    End Sub

    <Fact>
    Public Sub KeysTypedIntoTheRoadAndStreetCombosComeOutUpperCase()
        Dim window As frmSearchSegment = OpenWindow("Miles")
        ' OnKeyPress is protected, so reflection calls it. The test then reads the KeyChar that
        ' the window's handlers may have rewritten in the same args object.
        Dim onKeyPress As MethodInfo = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each combo As ComboBox In {window.cboPrimaryRoads, window.cboRoutes, window.cboCrossStreet1, window.cboCrossStreet2}
            Dim key As New KeyPressEventArgs("b"c)
            onKeyPress.Invoke(combo, {key})
            Assert.Equal("B"c, key.KeyChar)
        Next
    End Sub

    <Fact>
    Public Sub LeavingAComboWhoseTextIsNotInItsListIsRefused()
        Dim window As frmSearchSegment = OpenWindow("Miles")
        ' Focus only moves between controls in the active form, so the window is activated before
        ' the combo is focused.
        window.Activate()
        window.cboCrossStreet1.Focus()
        window.cboCrossStreet1.Text = "NOWHERE ST"
        window.nbxDistance1.Focus()
        ' Focus stays on the combo because leaving it with text that is not in its list is
        ' refused. Once the text is a listed street, leaving it is allowed.
        Assert.True(window.cboCrossStreet1.Focused)
        window.cboCrossStreet1.Text = "CEDAR ST"
        window.nbxDistance1.Focus()
        Assert.True(window.nbxDistance1.Focused)
    End Sub

End Class
