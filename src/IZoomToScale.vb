Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports Microsoft.VisualBasic

''' <summary>
''' Declared without Public, so it is Friend: only this assembly can implement it.
''' </summary>
Interface IZoomToScale

    ''' <summary>
    ''' Zooms to the map document scale.
    ''' </summary>
    Sub ZoomToScale(ByVal pMxDoc As IMxDocument)

End Interface
