' Collects the distinct non-null values of one field from a geodatabase cursor and returns them in
' ascending order as an enumerator. A caller sets Cursor and Field first, then reads UniqueValues,
' which reads the cursor to its end. UniqueValueCount reports the size of the last UniqueValues
' result and stays 0 until UniqueValues has been read.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Public Class DataStatisticsClassECL
    Implements IDataStatisticsECL
#Region "Private Members"
    ''' <summary>
    ''' Supplied through Cursor and read to its end by UniqueValues, so a second read of
    ''' UniqueValues without a new cursor finds no rows and returns an empty enumerator.
    ''' </summary>
    Private m_Cur As ESRI.ArcGIS.Geodatabase.ICursor
    Private m_Field As String = ""
    ''' <summary>
    ''' Set only as a side effect of reading UniqueValues, on every path it takes.
    ''' </summary>
    Private m_UniqueValueCount As Integer = 0
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Walks a fixed array, starting before the first element so the first MoveNext lands on index
    ''' 0.
    ''' </summary>
    Private Class ValuesEnum
        Implements System.Collections.IEnumerator
        Private ReadOnly m_Values() As Object
        Private m_Cur As Integer

        Public Sub New(ByVal lst() As Object)
            m_Values = lst
            m_Cur = -1
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Past the end, Current gives Nothing instead of indexing outside the array.
                If m_Cur < m_Values.Length Then
                    Return m_Values(m_Cur)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_Cur = -1
        End Sub

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' The position keeps growing past the end, so every further call keeps returning False
            ' until Reset.
            m_Cur = m_Cur + 1
            If m_Cur < m_Values.Length Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
#End Region

#Region "Properties"
    Public WriteOnly Property Cursor() As ICursor Implements IDataStatisticsECL.Cursor
        Set(ByVal Value As ICursor)
            m_Cur = Value
        End Set
    End Property

    Public Property Field() As String Implements IDataStatisticsECL.Field
        Get
            Return m_Field
        End Get
        Set(ByVal Value As String)
            m_Field = Value
        End Set
    End Property

    Public ReadOnly Property UniqueValues() As System.Collections.IEnumerator Implements IDataStatisticsECL.UniqueValues
        Get
            If Not m_Cur Is Nothing Then

                ' Only the keys are used: the list keeps them ordered and unique, and the empty
                ' strings are placeholders.
                Dim pSortLst As New System.Collections.Generic.SortedList(Of Object, String)

                Dim pRow As IRow = m_Cur.NextRow
                ' An empty cursor gives an empty enumerator and a count of 0 before any field
                ' lookup is made.
                If pRow Is Nothing Then
                    m_UniqueValueCount = 0
                    Return New ValuesEnum(New Object() {})
                End If

                ' The field index is found once, from the first row, and reused for every later
                ' row of the same cursor.
                Dim iIndex As Integer = pRow.Fields.FindField(m_Field)

                ' Null values are skipped: the list's comparer cannot order them among the others.
                While Not pRow Is Nothing
                    ' ContainsKey is checked first because SortedList.Add throws on a key already
                    ' present; for example, the values 5, 3, 5 give the keys 3 and 5.
                    If Not IsDBNull(pRow.Value(iIndex)) AndAlso Not pSortLst.ContainsKey(pRow.Value(iIndex)) Then
                        pSortLst.Add(pRow.Value(iIndex), "")
                    End If
                    pRow = m_Cur.NextRow
                End While

                ' The array is empty when every row read above held a null value.
                Dim lst(pSortLst.Count - 1) As Object
                pSortLst.Keys.CopyTo(lst, 0)
                ' The count is the number of distinct non-null values, matching the enumerator
                ' just built.
                m_UniqueValueCount = lst.Length
                Return New ValuesEnum(lst)
            End If

            ' With no cursor set, the result is empty and the count is reset to 0.
            m_UniqueValueCount = 0
            Return New ValuesEnum(New Object() {})
        End Get
    End Property

    Public ReadOnly Property UniqueValueCount() As Integer Implements IDataStatisticsECL.UniqueValueCount
        Get
            Return m_UniqueValueCount
        End Get
    End Property
#End Region

End Class
