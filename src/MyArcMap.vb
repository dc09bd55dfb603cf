Namespace My

    ''' <summary>
    ''' The add-in's handle on ArcMap: the application that ArcMap hands its add-ins when it loads
    ''' them, and that application's map document. Both are Nothing while no ArcMap is there.
    ''' </summary>
    Friend Module ArcMap

        Public ReadOnly Property Application As ESRI.ArcGIS.Framework.IApplication
            Get
                Return ESRI.ArcGIS.Desktop.AddIns.AddInHost.Application
            End Get
        End Property

        Public ReadOnly Property Document As ESRI.ArcGIS.ArcMapUI.IMxDocument
            Get
                If Application Is Nothing Then Return Nothing
                Return CType(Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            End Get
        End Property

    End Module

End Namespace
