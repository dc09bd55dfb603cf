' Stand-in for ArcObjects (ESRI.ArcGIS.Framework, ArcMapUI and Desktop.AddIns): the application
' and document interfaces that ArcMap hands an add-in, and the add-in button base class.
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.Framework

    Public Interface IDocument
    End Interface

    Public Interface IApplication
        ReadOnly Property Document As IDocument
    End Interface

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property Maps As IMaps
        ReadOnly Property ActiveView As IActiveView
        ReadOnly Property PageLayout As IPageLayout
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Desktop.AddIns

    ''' <summary>The application that ArcMap hands its add-ins when it loads them.</summary>
    Public NotInheritable Class AddInHost
        Private Sub New()
        End Sub

        Public Shared Property Application As ESRI.ArcGIS.Framework.IApplication
    End Class

    ''' <summary>
    ''' A toolbar button. ArcMap asks OnUpdate whether it is enabled and calls OnClick when it is
    ''' pressed, through Update and Click.
    ''' </summary>
    Public MustInherit Class Button
        Public Property Enabled As Boolean = True

        Protected Overridable Sub OnClick()
        End Sub

        Protected Overridable Sub OnUpdate()
        End Sub

        Friend Sub Click()
            OnClick()
        End Sub

        Friend Sub Update()
            OnUpdate()
        End Sub
    End Class

End Namespace
