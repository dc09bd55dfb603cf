Imports System.Data
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports Microsoft.VisualBasic
Imports Xunit

Public Class SorterTests

    ''' <summary>A sample layer opened from its layer file, as the search window opens it.</summary>
    Friend Shared Function SampleLayer(ByVal name As String) As IFeatureLayer
        ' ARCMAP_LAYERS points at the session's Layers folder and is set before the GxLayer is
        ' built from the relative .lyr name.
        Environment.SetEnvironmentVariable("ARCMAP_LAYERS", Path.Combine(ArcMapSession.Folder, "Layers"))
        Dim file As IGxFile = New GxLayer With {.Path = name & ".lyr"}
        ' The layer is cast to IFeatureLayer, so the name must refer to a feature layer file.
        Return CType(CType(file, IGxLayer).Layer, IFeatureLayer)
    End Function

    <Fact>
    Public Sub GetFieldUniqueSortRightJustifiesAndSortsTheDistinctValues()
        Dim sorter As New Sorter
        ' Values are right-justified to width 16 and sorted as padded strings, so shorter names
        ' sort first. For example, '    MAIN ST NRTH' (12 characters, 4 spaces) comes before '
        ' 10TH AVE PVERD' (14 characters, 2 spaces).
        Dim routes As Collection = sorter.GetFieldUniqueSort(SampleLayer("Search Routes"), "ROUTE_NAME", 16)
        Assert.Equal({"    MAIN ST NRTH", "   MAIN ST CNTRL", "  10TH AVE PVERD", "  CANYON RD MTNS"}, routes.Cast(Of String)())
        ' A value of one space is kept as it is.
        Dim clarifiers As Collection = sorter.GetFieldUniqueSort(SampleLayer("Search Limit 1 Pair Names"), "PAIR_CLARIFY", 3)
        ' At width 3, N and S become '  N' and '  S' and sort after the single space.
        Assert.Equal({" ", "  N", "  S"}, clarifiers.Cast(Of String)())
        ' A number field's values are padded as text.
        Dim measures As Collection = sorter.GetFieldUniqueSort(SampleLayer("Search Routes"), "TO_MEASURE", 10)
        ' At width 10, 10000 gains five spaces, while 47356.8151 already fills the width and sorts
        ' last.
        Assert.Equal({"     10000", "     12000", "     15000", "47356.8151"}, measures.Cast(Of String)())
        ' A field the layer lacks gives an empty collection, not an exception.
        Assert.Equal(0, sorter.GetFieldUniqueSort(SampleLayer("Search Routes"), "NO_SUCH_FIELD", 3).Count)
    End Sub

    <Fact>
    Public Sub SortCollectionReturnsASortedCopy()
        Dim unsorted As New Collection From {"pear", "apple", "fig", "banana", "cherry"}
        ' The result is a new collection. The original still holds 'pear' at its 1-based first
        ' position.
        Dim sorted As Collection = New Sorter().SortCollection(unsorted)
        Assert.Equal({"apple", "banana", "cherry", "fig", "pear"}, sorted.Cast(Of String)())
        Assert.Equal("pear", unsorted(1))
    End Sub

    <Fact>
    Public Sub QuickSortOrdersTheRange()
        ' The array is passed as Object. The bounds 0 and 5 are inclusive and cover all six items,
        ' including the repeated 3.
        Dim numbers As Object = New Integer() {5, 3, 9, 1, 7, 3}
        Call New Sorter().QuickSort(numbers, 0, 5)
        Assert.Equal({1, 3, 3, 5, 7, 9}, CType(numbers, Integer()))
    End Sub

End Class

''' <summary>
''' DataStatisticsClassECL is tested through its UniqueValues enumerator and UniqueValueCount over
''' one field of a cursor.
''' </summary>
Public Class DataStatisticsClassECLTests

    ''' <summary>
    ''' Filters the Search Limit 1 Pair Names sample layer with the where clause and collects its
    ''' distinct CROSS_STREET values.
    ''' </summary>
    Private Shared Function UniqueValues(ByVal where As String, ByRef count As Integer) As List(Of Object)
        Return UniqueValues(CType(SorterTests.SampleLayer("Search Limit 1 Pair Names").Search(New QueryFilter With {.WhereClause = where}, False), ICursor), "CROSS_STREET", count)
    End Function

    Private Shared Function UniqueValues(ByVal cursor As ICursor, ByVal field As String, ByRef count As Integer) As List(Of Object)
        ' The field is set at construction, before the cursor is assigned. The count is read only
        ' after the enumerator has been drained.
        Dim statistics As IDataStatisticsECL = New DataStatisticsClassECL With {.Field = field}
        statistics.Cursor = cursor
        Dim values As IEnumerator = statistics.UniqueValues
        Dim result As New List(Of Object)
        Do While values.MoveNext()
            result.Add(values.Current)
        Loop
        count = statistics.UniqueValueCount
        Return result
    End Function

    <Fact>
    Public Sub TheDistinctValuesOfTheFieldComeSortedWithTheirCount()
        Dim count As Integer
        ' The six distinct cross streets on 10TH AVE PVERD come back in alphabetical order.
        Assert.Equal({"ASH ST", "BUCK BLVD", "CEDAR ST", "ELM ST", "OLIVE LAKE BLVD", "PALM DR"}, UniqueValues("ROUTE_NAME = '10TH AVE PVERD'", count))
        Assert.Equal(6, count)
        ' A filter that matches no row must give no values and a count of 0.
        Assert.Empty(UniqueValues("ROUTE_NAME = 'NO SUCH ROUTE'", count))
        Assert.Equal(0, count)
        ' Rows whose value is null are left out.
        Dim speeds As New DataTable
        speeds.Columns.Add("SPEED", GetType(Double))
        For Each speed As Object In {35.0, DBNull.Value, 25.0, 35.0}
            speeds.Rows.Add(speed)
        Next
        ' An in-memory DataTable wrapped as a Table supplies the cursor. The rows 35, null, 25 and
        ' 35 reduce to 25 and 35, and the repeated 35 counts once.
        Dim cursor As ICursor = CType(CType(New Table(speeds, Nothing, Nothing), IFeatureClass).Search(Nothing, False), ICursor)
        Assert.Equal(New Object() {25.0, 35.0}, UniqueValues(cursor, "SPEED", count))
        Assert.Equal(2, count)
    End Sub

End Class
