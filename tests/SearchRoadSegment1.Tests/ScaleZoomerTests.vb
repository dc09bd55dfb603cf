Imports ArcMap
Imports ESRI.ArcGIS.esriSystem
Imports Xunit

Public Class ScaleZoomerTests

    ''' <summary>
    ''' Each row pairs a starting scale with the bracket it must end on. A value exactly on a
    ''' bracket, such as 24000, stays. A value just above one moves up to the next: 24000.5 becomes
    ''' 36000 and 1206000.5 becomes 1267200.
    ''' </summary>
    <Theory>
    <InlineData(20000.0, 24000.0)>
    <InlineData(24000.0, 24000.0)>
    <InlineData(24000.5, 36000.0)>
    <InlineData(1000000.0, 1200000.0)>
    <InlineData(1206000.5, 1267200.0)>
    Public Sub InDataViewTheScaleSnapsToItsBracket(ByVal scale As Double, ByVal snapped As Double)
        ' This test builds the application with False, unlike the layout test below, so zooming
        ' must leave the scale bar's division at 0.
        Dim app As New MxApplication(False)
        app.MxDocument.Map.MapScale = scale
        Call New ScaleZoomer().ZoomToScale(app.MxDocument)
        Assert.Equal(snapped, app.MxDocument.Map.MapScale)
        Assert.Equal(0.0, app.MxDocument.ScaleBar.Division)
    End Sub

    ''' <summary>
    ''' A scale of 20000 must give a feet bar divided at 2000, and 1300000 a miles bar divided at
    ''' 20. The scale text must take the same units.
    ''' </summary>
    <Theory>
    <InlineData(20000.0, 2000.0, esriUnits.esriFeet)>
    <InlineData(1300000.0, 20.0, esriUnits.esriMiles)>
    Public Sub InLayoutViewTheScaleBarAndScaleTextFollow(ByVal scale As Double, ByVal division As Double, ByVal units As esriUnits)
        Dim app As New MxApplication(True)
        app.MxDocument.Map.MapScale = scale
        Call New ScaleZoomer().ZoomToScale(app.MxDocument)
        Assert.Equal(division, app.MxDocument.ScaleBar.Division, 6)
        Assert.Equal(units, app.MxDocument.ScaleBar.Units)
        Assert.Equal(units, app.MxDocument.ScaleText.MapUnits)
    End Sub

End Class
