' Declares the statistics contract: a write-only cursor input and a field name, with read-only
' unique values and their count as results.
Imports ESRI.ArcGIS.Geodatabase

Public Interface IDataStatisticsECL

    WriteOnly Property Cursor() As ICursor

    Property Field() As String

    ReadOnly Property UniqueValues() As IEnumerator

    ReadOnly Property UniqueValueCount As Integer

End Interface
