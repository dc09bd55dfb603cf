' Stand-in for ArcObjects (ESRI.ArcGIS.esriSystem): the plain value classes the add-in uses.
Namespace ESRI.ArcGIS.esriSystem

    Public Class UID
        Public Property Value As Object
    End Class

    Public Interface IVariantArray
        Sub Add(ByVal element As Object)
        ReadOnly Property Count As Integer
        ReadOnly Property Element(ByVal index As Integer) As Object
    End Interface

    Public Class VarArray
        Implements IVariantArray

        Private ReadOnly m_Elements As New List(Of Object)

        Public Sub Add(ByVal element As Object) Implements IVariantArray.Add
            m_Elements.Add(element)
        End Sub

        Public ReadOnly Property Count As Integer Implements IVariantArray.Count
            Get
                Return m_Elements.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal index As Integer) As Object Implements IVariantArray.Element
            Get
                Return m_Elements(index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only feet and miles exist in this stub, while the ArcObjects esriUnits enumeration lists
    ''' many more units.
    ''' </summary>
    Public Enum esriUnits
        esriFeet = 3
        esriMiles = 5
    End Enum

    ''' <summary>A cancel tracker handed to a geoprocessing tool; the add-in passes Nothing.</summary>
    Public Interface ITrackCancel
    End Interface

End Namespace
