' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): fields, tables and feature classes over a
' System.Data.DataTable, query filters, cursors, rows and file-based workspaces.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriDatasetType
        esriDTTable = 10
    End Enum

#Region "Fields"
    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property AliasName As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
    End Interface

    Public Interface IFieldEdit
        Property Name As String
        Property AliasName As String
        Property Type As esriFieldType
        Property Length As Integer
        Property IsNullable As Boolean
        Property DefaultValue As Object
        Property Editable As Boolean
    End Interface

    Public Class Field
        Implements IField, IFieldEdit

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
        Public Property AliasName As String Implements IField.AliasName, IFieldEdit.AliasName
        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
        Public Property Length As Integer Implements IField.Length, IFieldEdit.Length
        Public Property IsNullable As Boolean = True Implements IFieldEdit.IsNullable
        Public Property DefaultValue As Object Implements IFieldEdit.DefaultValue
        Public Property Editable As Boolean = True Implements IFieldEdit.Editable
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal field As IField)
    End Interface

    Public Class Fields
        Implements IFields, IFieldsEdit

        Private ReadOnly m_Fields As New List(Of IField)

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            m_Fields.Add(field)
        End Sub

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_Fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_Fields(index)
            End Get
        End Property

        ''' <summary>Case-insensitive; -1 when no field has the name.</summary>
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return m_Fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>The names that a field check had to change.</summary>
    Public Interface IEnumFieldError
    End Interface

    Public Interface IFieldChecker
        Property ValidateWorkspace As IWorkspace
        Sub Validate(ByVal fields As IFields, ByRef fieldError As IEnumFieldError, ByRef fixedFields As IFields)
    End Interface

    ''' <summary>
    ''' Passes the fields through unchanged: every name the add-in gives is one a workspace accepts.
    ''' </summary>
    Public Class FieldChecker
        Implements IFieldChecker

        Public Property ValidateWorkspace As IWorkspace Implements IFieldChecker.ValidateWorkspace

        Public Sub Validate(ByVal fields As IFields, ByRef fieldError As IEnumFieldError, ByRef fixedFields As IFields) Implements IFieldChecker.Validate
            ' ArcObjects renames fields whose names the workspace refuses and lists them in
            ' fieldError. This stub hands the same fields back and reports no errors, so a name
            ' ArcObjects would have changed passes through unchanged.
            fieldError = Nothing
            fixedFields = fields
        End Sub
    End Class
#End Region

#Region "Query filters"
    Public Interface IQueryFilter
        Property WhereClause As String
        Property SubFields As String
        Sub AddField(ByVal name As String)
    End Interface

    Public Interface IQueryFilter2
        Inherits IQueryFilter
    End Interface

    Public Interface IQueryFilterDefinition
        Property PostfixClause As String
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter2, IQueryFilterDefinition

        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields
        Public Property PostfixClause As String = "" Implements IQueryFilterDefinition.PostfixClause

        Public Sub AddField(ByVal name As String) Implements IQueryFilter.AddField
            If SubFields = "*" OrElse SubFields = "" Then
                SubFields = name
            Else
                SubFields = SubFields & ", " & name
            End If
        End Sub
    End Class

    Public Class QueryFilterClass
        Inherits QueryFilter
    End Class
#End Region

#Region "Rows and cursors"
    Public Interface IRow
        Property Value(ByVal index As Integer) As Object
        ReadOnly Property Fields As IFields
        Sub Store()
    End Interface

    Public Interface IFeature
        Inherits IRow
        ReadOnly Property Shape As IGeometry
        ReadOnly Property Extent As IEnvelope
    End Interface

    ''' <summary>A row of a table or feature class: a copy of its values until Store writes them.</summary>
    Public Class Feature
        Implements IFeature

        Friend ReadOnly Table As Table
        Friend ReadOnly DataRow As DataRow
        Friend ReadOnly Values As Object()

        Friend Sub New(ByVal table As Table, ByVal dataRow As DataRow)
            Me.Table = table
            Me.DataRow = dataRow
            Values = dataRow.ItemArray
        End Sub

        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value
            Get
                Return Values(index)
            End Get
            Set(ByVal value As Object)
                Values(index) = value
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRow.Fields
            Get
                Return Table.Fields
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            Table.WriteRow(Me)
        End Sub

        Public ReadOnly Property Shape As IGeometry Implements IFeature.Shape
            Get
                Dim index As Integer = Table.FindField("SHAPE")
                If index < 0 Then Return Nothing
                Return TryCast(Values(index), IGeometry)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Return If(Shape Is Nothing, Nothing, Shape.Envelope)
            End Get
        End Property
    End Class

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function FindField(ByVal name As String) As Integer
        Sub UpdateFeature(ByVal feature As IFeature)
    End Interface

    ''' <summary>Serves search and update cursors of tables and feature classes alike.</summary>
    Public Class RowCursor
        Implements ICursor, IFeatureCursor

        Private ReadOnly m_Table As Table
        Private ReadOnly m_Rows As DataRow()
        Private m_Position As Integer

        Friend Sub New(ByVal table As Table, ByVal rows As DataRow())
            m_Table = table
            m_Rows = rows
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_Position >= m_Rows.Length Then Return Nothing
            m_Position += 1
            ' Each call gives a new Feature, whatever the recycling flag says. In ArcObjects a
            ' recycling cursor hands back one row object, refilled on each call.
            Return New Feature(m_Table, m_Rows(m_Position - 1))
        End Function

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return NextFeature()
        End Function

        Public Function FindField(ByVal name As String) As Integer Implements IFeatureCursor.FindField
            Return m_Table.FindField(name)
        End Function

        Public Sub UpdateFeature(ByVal feature As IFeature) Implements IFeatureCursor.UpdateFeature
            m_Table.WriteRow(CType(feature, Feature))
        End Sub
    End Class
#End Region

#Region "Tables and feature classes"
    Public Interface IDataset
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface ITable
        Function CreateRow() As IRow
    End Interface

    Public Interface IFeatureClass
        Function FindField(ByVal name As String) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function Update(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
    End Interface

    ''' <summary>
    ''' A table or feature class. Its rows live in a case-sensitive DataTable; a table of a
    ''' workspace is written back to its file on every Store.
    ''' </summary>
    Public Class Table
        Implements ITable, IFeatureClass, IDataset

        Protected Friend ReadOnly Data As DataTable
        Private ReadOnly m_Workspace As IWorkspace
        Private ReadOnly m_FilePath As String

        ''' <param name="filePath">The file the table is saved to, or Nothing for a table kept in memory.</param>
        Public Sub New(ByVal data As DataTable, ByVal workspace As IWorkspace, ByVal filePath As String)
            Me.Data = data
            Me.Data.CaseSensitive = True
            m_Workspace = workspace
            m_FilePath = filePath
        End Sub

        ''' <summary>An empty DataTable with one column a field.</summary>
        Public Shared Function NewData(ByVal name As String, ByVal fields As IFields) As DataTable
            Dim data As New DataTable(name)
            For i As Integer = 0 To fields.FieldCount - 1
                Dim field As IField = fields.Field(i)
                Dim column As DataColumn = data.Columns.Add(field.Name, ColumnType(field.Type))
                If field.Type = esriFieldType.esriFieldTypeOID Then
                    column.AutoIncrement = True
                    column.AutoIncrementSeed = 1
                End If
            Next
            Return data
        End Function

        Private Shared Function ColumnType(ByVal type As esriFieldType) As System.Type
            Select Case type
                Case esriFieldType.esriFieldTypeOID
                    Return GetType(Integer)
                Case esriFieldType.esriFieldTypeDouble
                    Return GetType(Double)
                Case esriFieldType.esriFieldTypeString
                    Return GetType(String)
                Case Else
                    Return GetType(Object)
            End Select
        End Function

        Private Shared Function FieldType(ByVal column As DataColumn) As esriFieldType
            If column.AutoIncrement Then Return esriFieldType.esriFieldTypeOID
            If column.DataType Is GetType(Double) Then Return esriFieldType.esriFieldTypeDouble
            If column.DataType Is GetType(String) Then Return esriFieldType.esriFieldTypeString
            Return esriFieldType.esriFieldTypeGeometry
        End Function

        Public ReadOnly Property Fields As IFields
            Get
                Dim result As New Fields
                For Each column As DataColumn In Data.Columns
                    result.AddField(New Field With {.Name = column.ColumnName, .AliasName = column.ColumnName, .Type = FieldType(column)})
                Next
                Return result
            End Get
        End Property

        ''' <summary>Case-insensitive; -1 when no field has the name.</summary>
        Public Function FindField(ByVal name As String) As Integer Implements IFeatureClass.FindField
            Return Data.Columns.IndexOf(name)
        End Function

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_Workspace
            End Get
        End Property

        Public Function CreateRow() As IRow Implements ITable.CreateRow
            Return New Feature(Me, Data.NewRow())
        End Function

        Public Function SearchFeatures(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return OpenCursor(filter, Nothing)
        End Function

        Public Function Update(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            ' Search and Update open the same cursor here, so UpdateFeature works on either. In
            ' ArcObjects only a cursor from Update accepts UpdateFeature.
            Return OpenCursor(filter, Nothing)
        End Function

        ''' <summary>
        ''' The rows that the filter's WhereClause and a layer's definition expression both let
        ''' through, in the order of the filter's "ORDER BY" postfix clause.
        ''' </summary>
        Friend Function OpenCursor(ByVal filter As IQueryFilter, ByVal definitionExpression As String) As RowCursor
            Refresh()
            Dim conditions As New List(Of String)
            If filter IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(filter.WhereClause) Then conditions.Add("(" & filter.WhereClause & ")")
            If Not String.IsNullOrWhiteSpace(definitionExpression) Then conditions.Add("(" & definitionExpression & ")")
            Dim sort As String = ""
            Dim definition As IQueryFilterDefinition = TryCast(filter, IQueryFilterDefinition)
            If definition IsNot Nothing AndAlso definition.PostfixClause IsNot Nothing Then
                ' Only an ORDER BY postfix clause takes effect. Any other postfix clause is
                ' dropped here without an error.
                Dim order As Match = Regex.Match(definition.PostfixClause, "^\s*ORDER\s+BY\s+(.*)$", RegexOptions.IgnoreCase)
                If order.Success Then sort = order.Groups(1).Value
            End If
            ' The conditions go to DataTable.Select, so the where clause must use its expression
            ' language rather than the geodatabase's SQL. Every column is returned, whereas
            ' ArcObjects fetches only the SubFields and leaves the other fields null.
            Return New RowCursor(Me, Data.Select(String.Join(" AND ", conditions), sort))
        End Function

        ''' <summary>Brings Data up to date before a search; a table that derives its rows overrides it.</summary>
        Protected Friend Overridable Sub Refresh()
        End Sub

        ''' <summary>Writes a row's values into its table, adds a new row, and saves the table.</summary>
        Protected Friend Overridable Sub WriteRow(ByVal row As Feature)
            For i As Integer = 0 To Data.Columns.Count - 1
                If Not Data.Columns(i).AutoIncrement Then row.DataRow(i) = ToColumn(Data.Columns(i), row.Values(i))
            Next
            If row.DataRow.RowState = DataRowState.Detached Then Data.Rows.Add(row.DataRow)
            row.DataRow.ItemArray.CopyTo(row.Values, 0)
            Save()
        End Sub

        Protected Friend Shared Function ToColumn(ByVal column As DataColumn, ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            If column.DataType Is GetType(Object) Then Return value
            Return Convert.ChangeType(value, column.DataType, CultureInfo.InvariantCulture)
        End Function

        Protected Friend Sub Save()
            If m_FilePath IsNot Nothing Then Data.WriteXml(m_FilePath, XmlWriteMode.WriteSchema)
        End Sub
    End Class
#End Region

#Region "Workspaces"
    Public Interface IWorkspace
        ReadOnly Property PathName As String
    End Interface

    Public Interface IWorkspace2
        Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenTable(ByVal name As String) As ITable
        Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extClsid As UID, ByVal configKeyword As String) As ITable
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal path As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    ''' <summary>A folder that keeps each table in a file of its own, NAME.xml.</summary>
    Public Class Workspace
        Implements IWorkspace, IWorkspace2, IFeatureWorkspace

        Public Sub New(ByVal path As String)
            PathName = path
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName

        Private Function TableFile(ByVal name As String) As String
            Return Path.Combine(PathName, name & ".xml")
        End Function

        Public Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean Implements IWorkspace2.NameExists
            ' The dataset type is ignored: any NAME.xml file in the folder counts as an existing
            ' name, whatever kind of dataset was asked about.
            Return File.Exists(TableFile(name))
        End Function

        Public Function OpenTable(ByVal name As String) As ITable Implements IFeatureWorkspace.OpenTable
            If Not NameExists(esriDatasetType.esriDTTable, name) Then
                Throw New Runtime.InteropServices.COMException("Table " & name & " does not exist in " & PathName & ".")
            End If
            Dim data As New DataTable
            data.ReadXml(TableFile(name))
            Return New Table(data, Me, TableFile(name))
        End Function

        Public Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extClsid As UID, ByVal configKeyword As String) As ITable Implements IFeatureWorkspace.CreateTable
            If NameExists(esriDatasetType.esriDTTable, name) Then
                Throw New Runtime.InteropServices.COMException("Table " & name & " already exists in " & PathName & ".")
            End If
            ' The clsid, extClsid and configKeyword arguments are ignored, and the fields are used
            ' exactly as given.
            Dim result As New Table(Table.NewData(name, fields), Me, TableFile(name))
            result.Save()
            Return result
        End Function

        ''' <summary>Opens a workspace folder; a missing folder is refused as a missing geodatabase is.</summary>
        Public Shared Function Open(ByVal path As String) As Workspace
            If Not Directory.Exists(path) Then
                Throw New Runtime.InteropServices.COMException("Workspace " & path & " does not exist.")
            End If
            Return New Workspace(path)
        End Function
    End Class

    Public Interface IGPValue
        Function GetAsText() As String
    End Interface
#End Region

End Namespace
