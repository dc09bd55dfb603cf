Imports Microsoft.VisualBasic
Imports ESRI.ArcGIS.Carto

'**********************************************************************************
'*** Für die Sortierung wird der unsortierte Collection (C) transferiert
'*** in den Module Conmon 'GetFieldUniqueSort(ByVal pFLayer As IFeatureLayer, ByVal strField As String, ByVal intRightJustify As Integer) as Collection
'*** und dann durch die Function 'QuickSort' als sortierte Index, hier intTempIndex, zurückgewonnen.
Public Interface ISorter

    '*** Anlegen eine Collection mit ein Feldwert und Funktion DataStatisticsECL
    Function GetFieldUniqueSort(ByVal pFLayer As IFeatureLayer, ByVal strField As String, ByVal intRightJustify As Integer) As Collection
    '*** Sortierung der Collection durch QuickSort
    Function SortCollection(ByVal c As Collection) As Collection
    ''' <summary>
    ''' Index is passed ByVal, but an array is a reference type, so changes to its elements reach
    ''' the caller.
    ''' </summary>
    Sub Heapify(ByVal c As Collection, ByVal Index() As Integer, ByVal i1 As Integer, ByVal n As Integer)
    Sub Exchange(ByVal Index() As Integer, ByVal i As Integer, ByVal j As Integer)
    ''' <summary>
    ''' sortArray is ByRef, so an implementation can replace the caller's array; First and Last
    ''' bound the sorted range.
    ''' </summary>
    Sub QuickSort(ByRef sortArray As Object, ByVal First As Integer, ByVal Last As Integer)

End Interface
