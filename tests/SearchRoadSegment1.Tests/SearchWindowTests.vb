Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Geodatabase
Imports Xunit

''' <summary>
''' Each test disposes by closing the search windows, so no window from one test is left open for
''' the next.
''' </summary>
Public Class SearchWindowTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ArcMapSession.CloseWindows()
    End Sub

    <Fact>
    Public Sub TheButtonIsEnabledOnlyWhileArcMapIsThere()
        ArcMapSession.Start()
        Dim button As ESRI.ArcGIS.Desktop.AddIns.Button = ArcMapSession.CreateButton()
        ' With AddInHost.Application cleared, Update must disable the button. After Start runs
        ' again, Update must enable it.
        AddInHost.Application = Nothing
        button.Update()
        Assert.False(button.Enabled)
        ArcMapSession.Start()
        button.Update()
        Assert.True(button.Enabled)
    End Sub

    <Fact>
    Public Sub ASecondClickShowsTheOpenWindowAgain()
        ArcMapSession.Start()
        Dim button As ESRI.ArcGIS.Desktop.AddIns.Button = ArcMapSession.CreateButton()
        button.Click()
        ' Single fails the test if the first click opened more than one window.
        Dim window As frmSearchSegment = ArcMapSession.SearchWindows().Single()
        window.Hide()
        button.Click()
        ' The second click must show the same hidden form again rather than build a new one.
        Assert.Same(window, ArcMapSession.SearchWindows().Single())
        Assert.True(window.Visible)
    End Sub

    <Fact>
    Public Sub LoadingOnANewWorkspaceCreatesTheTableAndTheLayerAndFillsTheBoxes()
        Dim app As ArcMap.MxApplication = ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()

        ' The two pair-name layers must sit above the segment, road and route layers. The Search
        ' Segment feature class must start with exactly one row, on 10TH AVE PVERD.
        Dim map As IMap = app.MxDocument.FocusMap
        Dim names As New List(Of String)
        For i As Integer = 0 To map.LayerCount - 1
            names.Add(map.Layer(i).Name)
        Next
        Assert.Equal({"Search Limit 1 Pair Names", "Search Limit 2 Pair Names", "Search Segment", "Search Road", "Search Routes"}, names)
        Dim segments As IFeatureCursor = ArcMapSession.SearchSegments()
        Assert.Equal("10TH AVE PVERD", ArcMapSession.Stored(segments.NextFeature(), "ROUTE_NAME"))
        Assert.Null(segments.NextFeature())

        ' The boxes fill from that one row: the distinct primary roads in alphabetical order, then
        ' its route, both cross streets, directions, units, and three measures in feet.
        Assert.Equal({"10TH AVE", "CANYON RD", "MAIN ST"}, window.cboPrimaryRoads.Items.Cast(Of String)())
        Assert.Equal("10TH AVE", window.cboPrimaryRoads.Text)
        Assert.Equal("10TH AVE PVERD", window.cboRoutes.Text)
        Assert.Equal("BUCK BLVD", window.cboCrossStreet1.Text)
        Assert.Equal("OLIVE LAKE BLVD", window.cboCrossStreet2.Text)
        Assert.Equal("East", window.cboDirection1.Text)
        Assert.Equal("West", window.cboDirection2.Text)
        Assert.Equal("Miles", window.cboUnits.Text)
        ' The length is offset measure 2 less pair measure 1: 44356.8151 - 4789.5547 = 39567.2604.
        Assert.Equal(4789.5547D, window.nbxPairMeasure1Feet.Value)
        Assert.Equal(44356.8151D, window.nbxOffsetMeasure2Feet.Value)
        Assert.Equal(39567.2604D, window.nbxMeasureLengthFeet.Value)

        ' Without a fields collection CreateTable gives the same layout and default row.
        Dim table As ITable = window.CreateTable(New Workspace(Path.GetDirectoryName(Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE"))), "Other_Segment", Nothing)
        Assert.Equal("10TH AVE PVERD", ArcMapSession.Stored(CType(table, IFeatureClass).Search(Nothing, False).NextFeature(), "ROUTE_NAME"))

        ' A Search Segment layer that reads another workspace is rebuilt on the current one, even
        ' at the top of the map.
        ArcMapSession.CloseWindows()
        ' Removing both pair-name layers leaves Search Segment as layer 0 when the window reopens.
        map.DeleteLayer(ArcMapSession.FocusMapLayer("Search Limit 1 Pair Names"))
        map.DeleteLayer(ArcMapSession.FocusMapLayer("Search Limit 2 Pair Names"))
        ' A unique GUID folder under the temp path guarantees the new workspace holds no data from
        ' an earlier run.
        Dim other As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Other.gdb")
        Directory.CreateDirectory(other)
        ' After this change, reopening must rebuild Search Segment on the new folder, which
        ' GetPathForALayer confirms below.
        Environment.SetEnvironmentVariable("ARCMAP_WORKSPACE", other)
        window = ArcMapSession.OpenSearchWindow()
        Assert.Equal(other, window.GetPathForALayer(ArcMapSession.FocusMapLayer("Search Segment")))
    End Sub

    <Fact>
    Public Sub OnAWorkspaceThatIsNoGeodatabaseTheWindowOpensWithNoSegmentAndSubmitSaysSo()
        ' The workspace folder is named Plain and has no .gdb ending. Opening the window there
        ' must show no message box, yet the boxes still show the default route.
        ArcMapSession.Restart(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Plain"))
        Dim window As frmSearchSegment = Nothing
        Assert.Empty(ArcMapSession.ClosingMessageBoxes(Sub() window = ArcMapSession.OpenSearchWindow()))
        Assert.Equal("10TH AVE PVERD", window.cboRoutes.Text)
        window.cboCrossStreet1.SelectedItem = "CEDAR ST"
        window.cboCrossStreet2.SelectedItem = "PALM DR (S)"
        ' Submit must then raise exactly one message box, which names the missing Search Segment
        ' layer.
        Dim messages As List(Of String) = ArcMapSession.ClosingMessageBoxes(Sub() window.cmdSubmit.PerformClick())
        Assert.Equal("No Search Segment layer!  The workspace must be a file or personal geodatabase.", messages.Single())
    End Sub

    <Fact>
    Public Sub CancelHidesTheWindowAndTheNextClickShowsItWithItsChoices()
        ArcMapSession.Start()
        Dim window As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        ' A choice made before Cancel must still be set afterwards, which shows that Cancel hides
        ' the form instead of disposing it.
        window.chkRotate.Checked = True
        window.cmdCancel.PerformClick()
        Assert.False(window.Visible)

        Dim again As frmSearchSegment = ArcMapSession.OpenSearchWindow()
        Assert.Same(window, again)
        Assert.True(again.Visible)
        Assert.True(again.chkRotate.Checked)
    End Sub

End Class
