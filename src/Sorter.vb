' Builds sorted lists of a field's distinct values and provides the sorting routines they use.
' GetFieldUniqueSort collects the unique values of one field from a feature layer, left-pads them
' with spaces, and passes the collection to SortCollection. SortCollection performs a heapsort
' through an index array, using Heapify and Exchange. QuickSort is a separate in-place sort for an
' array passed by reference.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Collections

Public Class Sorter
    Implements ISorter

    Sub New()

    End Sub

    ''' <summary>
    ''' Swaps two entries of the index array. The collection items themselves never move.
    ''' </summary>
    Public Sub Exchange(ByVal Index() As Int32, _
                        ByVal i As Int32, _
                        ByVal j As Int32) _
                        Implements ISorter.Exchange

        Dim temp As Int32
        temp = Index(i)
        Index(i) = Index(j)
        Index(j) = temp

    End Sub

    ''' <summary>
    ''' Returns an empty collection when the layer has no feature class or the field does not exist.
    ''' Otherwise it returns the field's unique values as strings in sorted order.
    ''' </summary>
    Public Function GetFieldUniqueSort(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, _
                                       ByVal strField As String, _
                                       ByVal intRightJustify As Integer) _
                                       As Microsoft.VisualBasic.Collection Implements ISorter.GetFieldUniqueSort


        Dim pFLayerCol As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Dim pFClass As IFeatureClass = pFLayer.FeatureClass
        If pFClass Is Nothing Then Return pFLayerCol

        If pFClass.FindField(strField) = -1 Then
            If Not pFClass Is Nothing Then Marshal.ReleaseComObject(pFClass)
            Return pFLayerCol
        End If
        ' Only the requested field is fetched, and the search is run with recycling turned off.
        Dim pQFilter As IQueryFilter = New QueryFilter
        pQFilter.AddField(strField)
        Dim pCursor As ICursor
        pCursor = pFLayer.Search(pQFilter, False)

        Dim pDS_ECL As IDataStatisticsECL = New DataStatisticsClassECL
        pDS_ECL.Field = strField
        pDS_ECL.Cursor = pCursor

        Dim pNumEnum As IEnumerator = pDS_ECL.UniqueValues
        pNumEnum.Reset()
        pNumEnum.MoveNext()
        Dim pNum As Object = pNumEnum.Current
        Dim iCnt As Integer
        Do Until IsNothing(pNum)
            ' A value that is exactly one space is added without padding.
            If CType(pNum, String) = " " Then
                pFLayerCol.Add(CType(pNum, String))
                pNumEnum.MoveNext()
                pNum = pNumEnum.Current
            Else
                Dim strNum As String = CType(pNum, String)
                ' Pads on the left to intRightJustify characters so that string comparison orders
                ' numbers of different lengths correctly. For example, "7" with a width of 3 runs
                ' the loop for 0 and 1 and becomes "  7". Values already at or beyond the width
                ' are left as they are.
                For iCnt = 0 To intRightJustify - 1 - Len(strNum)
                    strNum = " " & strNum
                Next
                pFLayerCol.Add(strNum)
                pNumEnum.MoveNext()
                pNum = pNumEnum.Current
            End If
        Loop
        pNumEnum = Nothing

        If Not pFClass Is Nothing Then Marshal.ReleaseComObject(pFClass)
        If Not pQFilter Is Nothing Then Marshal.ReleaseComObject(pQFilter)
        If Not pDS_ECL Is Nothing Then pDS_ECL = Nothing
        If Not pCursor Is Nothing Then Marshal.ReleaseComObject(pCursor)
        Return SortCollection(pFLayerCol)

    End Function

    ''' <summary>
    ''' Sifts the entry at position i1 down a max-heap that occupies the first n index positions.
    ''' Items are compared through the index, so c.Item(Index(x)) is the value at heap position x.
    ''' Positions at n \ 2 or beyond have no children, which is why the loop stops there.
    ''' </summary>
    Public Sub Heapify(ByVal c As Microsoft.VisualBasic.Collection, _
                       ByVal Index() As Int32, _
                       ByVal i1 As Int32, _
                       ByVal n As Int32) _
                       Implements ISorter.Heapify

        Dim lim As Int32 = n \ 2
        Dim i As Int32 = i1
        Dim ch As Int32
        Do While i < lim
            ch = 2 * i + 1
            ' Picks the larger of the two children when a right child exists within n.
            If ch + 1 < n Then
                If c.Item(Index(ch)) < c.Item(Index(ch + 1)) Then
                    ch = ch + 1
                End If
            End If
            If (c.Item(Index(i)) >= c.Item(Index(ch))) Then Exit Do
            Exchange(Index, i, ch)
            i = ch
        Loop

    End Sub

    ''' <summary>
    ''' Hoare-style quicksort over sortArray from First to Last inclusive, pivoting on the middle
    ''' element. The inner scans stop at the pivot value, which keeps iL and iR inside the range.
    ''' </summary>
    Public Sub QuickSort(ByRef sortArray As Object, _
                         ByVal First As Integer, _
                         ByVal Last As Integer) _
                         Implements ISorter.QuickSort

        Dim iL As Integer
        Dim iR As Integer
        Dim Mid As Object
        Dim tmp As Object
        iL = First
        iR = Last

        ' The midpoint uses floating-point division, so an odd sum such as 0 + 3 gives 1.5, which
        ' is rounded rather than truncated when it is used as an index.
        Mid = sortArray((First + Last) / 2)

        Do
            Do While sortArray(iL) < Mid
                iL = iL + 1
            Loop

            Do While sortArray(iR) > Mid
                iR = iR - 1
            Loop

            If iL <= iR Then
                tmp = sortArray(iL)
                sortArray(iL) = sortArray(iR)
                sortArray(iR) = tmp

                iL = iL + 1
                iR = iR - 1
            End If

        Loop Until iL > iR

        If First < iR Then QuickSort(sortArray, First, iR)
        If iL < Last Then QuickSort(sortArray, iL, Last)

    End Sub

    ''' <summary>
    ''' Sorts indirectly and returns a new ascending collection. The input collection is not
    ''' reordered, and duplicates are kept.
    ''' </summary>
    Public Function SortCollection(ByVal c As Microsoft.VisualBasic.Collection) _
                                    As Microsoft.VisualBasic.Collection Implements ISorter.SortCollection

        Dim n As Integer = c.Count
        If n = 0 Then Return New Microsoft.VisualBasic.Collection

        Dim Index(n - 1) As Int32
        Dim i As Int32, k As Int32

        For i = 0 To (n - 1)
            ' The index holds keys from 1 to n because Collection.Item is 1-based.
            Index(i) = i + 1
        Next i

        ' Builds the heap bottom-up from the last parent at n \ 2 - 1. For n = 5, that means
        ' positions 1 and then 0.
        For i = (n \ 2 - 1) To 0 Step -1
            Heapify(c, Index, i, n)
        Next i

        ' Each pass moves the current maximum to position k - 1, then restores the heap over the
        ' shrinking prefix. This leaves Index in ascending order of item value.
        For k = n To 2 Step -1
            Exchange(Index, 0, k - 1)
            Heapify(c, Index, 0, k - 1)
        Next k

        Dim s As New Microsoft.VisualBasic.Collection
        For i = 0 To (n - 1)
            s.Add(c.Item(Index(i)))
        Next i
        Return s

    End Function

End Class
