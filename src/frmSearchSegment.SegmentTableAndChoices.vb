' Builds a route-event table, turns it into a map layer through geoprocessing, and handles the
' combo boxes and number boxes that pick a primary road, route, two cross-street limits, offsets,
' directions and units. CreateTable either opens an existing table or creates one from the fixed
' field layout of CreateFieldsCollectionForTable, then writes one seed row by field position, so
' that layout's order is a contract. MakeRouteEventLayer runs the MakeRouteEventLayer_lr tool on a
' Search_Segment table, using the ROUTE_NAME, LIMIT1_MEASURE and LIMIT2_MEASURE columns, then
' finds the new layer by name and restyles it with ChangeLineColor. The event handlers do nothing
' until m_FormLoaded is set. They copy each choice into shared m_ fields before calling the form's
' GetRoutesList, GetCrossStreetLists, GetOffset and GetCrossStreet methods, and the cboUnits
' handler keeps both limits in one shared unit.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI



Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

#Region " Create ROUTE_EVENT Table "
    ''' <summary>
    ''' Returns Nothing for a null workspace, and returns an already existing table of that name
    ''' untouched, with no schema check and no seed row. Otherwise it validates the fields against
    ''' the workspace, creates the table and stores one row. Calling it twice with the same name
    ''' therefore adds no second row. A caller passing its own fields must keep the same positional
    ''' layout, because the row writes below address fields by index.
    ''' </summary>
    Public Function CreateTable(ByVal workspace As IWorkspace2, _
                             ByVal tableName As String, ByVal fields As IFields) As ITable

        ' The class ID is only filled in on the create path. "esriGeoDatabase.Object" makes the
        ' new table hold plain object rows.
        Dim clsid As New UID

        If workspace Is Nothing Then
            Return Nothing
        End If
        ' The implicit conversion queries the workspace for IFeatureWorkspace at run time, so a
        ' workspace type without it fails here, before any table is opened or created.
        Dim featureWorkspace As IFeatureWorkspace = workspace

        Dim table As ITable
        If workspace.NameExists(esriDatasetType.esriDTTable, tableName) Then
            table = featureWorkspace.OpenTable(tableName)
            Return table
        End If

        'Assign values
        clsid.Value = "esriGeoDatabase.Object"

        ' With no fields passed in, the table gets the layout from CreateFieldsCollectionForTable,
        ' which the row writes below expect, plus one string field.
        If fields Is Nothing Then
            fields = CreateFieldsCollectionForTable()

            Dim fieldsEdit As IFieldsEdit = fields
            Dim fld As IField = New Field
            Dim fldEdit As IFieldEdit = fld
            fldEdit.Name = "SampleField"
            fldEdit.Type = esriFieldType.esriFieldTypeString
            fldEdit.IsNullable = True
            fldEdit.AliasName = "Sample Field Column"
            fldEdit.DefaultValue = "test"
            fldEdit.Editable = True
            fldEdit.Length = 100
            fieldsEdit.AddField(fld)
        End If

        ' FieldChecker adjusts field names and properties that the target workspace would reject.
        ' The table is built from the adjusted set in enumFields, not from the set that was passed
        ' in. Adjustment changes names and not order, so the positional writes still line up.
        Dim fieldChecker As IFieldChecker = New FieldChecker
        Dim validatedFields As IEnumFieldError = Nothing
        Dim enumFields As IFields = Nothing
        fieldChecker.ValidateWorkspace = workspace
        fieldChecker.Validate(fields, validatedFields, enumFields)
        ' No extension class ID and an empty configuration keyword are passed, so the table gets
        ' the workspace's default storage.
        table = featureWorkspace.CreateTable(tableName, enumFields, clsid, Nothing, "")

        ' Index 0 is the OBJECTID, which the geodatabase assigns, so writes start at 1. With the
        ' default layout, index 3 is LIMIT1_MEASURE (4789.5547) and index 5 is LIMIT2_MEASURE
        ' (44356.8151). These are the from and to measures named in MakeRouteEventLayer's event
        ' properties. The pair measures at 17 and 29 repeat those same two numbers. SampleField at
        ' index 33 is not written and keeps its default.
        Dim Row As IRow = table.CreateRow()
        ' Indexes 1, 2 and 4 hold ROUTE_NAME, LIMIT1_ROUTE_NAME and LIMIT2_ROUTE_NAME, which are
        ' the same route here. Indexes 6 to 8 hold FULL_NAME, STREET_NAME and
        ' AREA_PLAN_ABBREVIATION.
        Row.Value(1) = "10TH AVE PVERD"
        Row.Value(2) = "10TH AVE PVERD"
        Row.Value(3) = 4789.5547
        Row.Value(4) = "10TH AVE PVERD"
        Row.Value(5) = 44356.8151
        Row.Value(6) = "10TH AVE"
        Row.Value(7) = "10TH AVE"
        Row.Value(8) = "PVERD"
        ' Indexes 9 to 20 are the LIMIT1 block and 21 to 32 the LIMIT2 block, in the same order,
        ' offset by 12. For example, the LIMIT1 direction sits at 12 ("East") and the LIMIT2
        ' direction at 24 ("West").
        Row.Value(9) = "BUCK BLVD"
        Row.Value(10) = 0
        Row.Value(11) = "Miles"
        Row.Value(12) = "East"
        Row.Value(13) = "{10TH AVE}{BUCK BLVD}"
        ' This X/Y link value is exactly 28 characters, two braced 12-character numbers, which
        ' matches the Length of 28 given to the X_Y_LINK fields.
        Row.Value(14) = "{7038386.3775}{2177082.9116}"
        Row.Value(15) = "{7038386.3775}{2177082.9116}{10TH AVE}{BUCK BLVD}"
        Row.Value(16) = "{7038386.3775}{2177082.9116}{10TH AVE PVERD}"
        Row.Value(17) = 4789.5547
        ' LIMIT1_MULTIPLIER is stored as 1 here and LIMIT2_MULTIPLIER as -1 at index 30.
        Row.Value(18) = 1
        Row.Value(19) = " "
        Row.Value(20) = 0
        Row.Value(21) = "OLIVE LAKE BLVD"
        Row.Value(22) = 0
        Row.Value(23) = "Miles"
        Row.Value(24) = "West"
        Row.Value(25) = "{10TH AVE}{OLIVE LAKE BLVD}"
        Row.Value(26) = "{7077937.4204}{2178122.7281}"
        Row.Value(27) = "{7077937.4204}{2178122.7281}{10TH AVE}{OLIVE LAKE BLVD}"
        Row.Value(28) = "{7077937.4204}{2178122.7281}{10TH AVE PVERD}"
        Row.Value(29) = 44356.8151
        Row.Value(30) = -1
        Row.Value(31) = " "
        Row.Value(32) = 0
        ' Store commits the row. Without it the values set above are discarded and the new table
        ' stays empty.
        Row.Store()

        Return table

    End Function


    ''' <summary>
    ''' Builds the 33-field layout in a fixed order: OBJECTID, three route and measure pairs, three
    ''' name fields, then two 12-field limit blocks. CreateTable writes rows by index against this
    ''' order, so inserting, removing or moving a field shifts every later index and misplaces the
    ''' seed values. Each call returns a new, independent collection.
    ''' </summary>
    Public Function CreateFieldsCollectionForTable() As IFields
        Dim fields As IFields = New ESRI.ArcGIS.Geodatabase.Fields
        Dim fieldsEdit As IFieldsEdit = CType(fields, IFieldsEdit)

        ' The OID field is added first so it takes index 0 and every data field starts at index 1.
        Dim oIdField As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim oIdFieldEdit As IFieldEdit = CType(oIdField, IFieldEdit)
        oIdFieldEdit.Name = "OBJECTID"
        oIdFieldEdit.AliasName = "OBJECTID"
        oIdFieldEdit.Type = esriFieldType.esriFieldTypeOID
        fieldsEdit.AddField(oIdField)

        ' The string lengths set here cap what can be stored. For example, ROUTE_NAME and both
        ' limit route names allow 72 characters, and the direction and clarify fields only 5.
        Dim ROUTE_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim ROUTE_NAME_FieldEdit As IFieldEdit = CType(ROUTE_NAME_Field, IFieldEdit)
        ROUTE_NAME_FieldEdit.Length = 72
        ROUTE_NAME_FieldEdit.Name = "ROUTE_NAME"
        ROUTE_NAME_FieldEdit.AliasName = "ROUTE_NAME"
        ROUTE_NAME_FieldEdit.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(ROUTE_NAME_Field)

        Dim LIMIT1_ROUTE_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_ROUTE_NAME_EDIT As IFieldEdit = CType(LIMIT1_ROUTE_NAME_Field, IFieldEdit)
        LIMIT1_ROUTE_NAME_EDIT.Length = 72
        LIMIT1_ROUTE_NAME_EDIT.Name = "LIMIT1_ROUTE_NAME"
        LIMIT1_ROUTE_NAME_EDIT.AliasName = "LIMIT1_ROUTE_NAME"
        LIMIT1_ROUTE_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_ROUTE_NAME_Field)

        ' LIMIT1_MEASURE is a double. Together with LIMIT2_MEASURE, it is what the route event
        ' layer reads as the segment's start and end along the route.
        Dim LIMIT1_MEASURE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_MEASURE_EDIT As IFieldEdit = CType(LIMIT1_MEASURE_Field, IFieldEdit)
        LIMIT1_MEASURE_EDIT.Length = 30
        LIMIT1_MEASURE_EDIT.Name = "LIMIT1_MEASURE"
        LIMIT1_MEASURE_EDIT.AliasName = "LIMIT1_MEASURE"
        LIMIT1_MEASURE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT1_MEASURE_Field)

        Dim LIMIT2_ROUTE_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_ROUTE_NAME_EDIT As IFieldEdit = CType(LIMIT2_ROUTE_NAME_Field, IFieldEdit)
        LIMIT2_ROUTE_NAME_EDIT.Length = 72
        LIMIT2_ROUTE_NAME_EDIT.Name = "LIMIT2_ROUTE_NAME"
        LIMIT2_ROUTE_NAME_EDIT.AliasName = "LIMIT2_ROUTE_NAME"
        LIMIT2_ROUTE_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_ROUTE_NAME_Field)

        Dim LIMIT2_MEASURE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_MEASURE_EDIT As IFieldEdit = CType(LIMIT2_MEASURE_Field, IFieldEdit)
        LIMIT2_MEASURE_EDIT.Name = "LIMIT2_MEASURE"
        LIMIT2_MEASURE_EDIT.AliasName = "LIMIT2_MEASURE"
        LIMIT2_MEASURE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT2_MEASURE_Field)

        Dim FULL_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim FULL_NAME_EDIT As IFieldEdit = CType(FULL_NAME_Field, IFieldEdit)
        FULL_NAME_EDIT.Length = 50
        FULL_NAME_EDIT.Name = "FULL_NAME"
        FULL_NAME_EDIT.AliasName = "FULL_NAME"
        FULL_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(FULL_NAME_Field)

        Dim STREET_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim STREET_NAME_EDIT As IFieldEdit = CType(STREET_NAME_Field, IFieldEdit)
        STREET_NAME_EDIT.Length = 50
        STREET_NAME_EDIT.Name = "STREET_NAME"
        STREET_NAME_EDIT.AliasName = "STREET_NAME"
        STREET_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(STREET_NAME_Field)

        ' Five characters is the cap for the area plan abbreviation; the seed value "PVERD" fills
        ' it exactly.
        Dim AREA_PLAN_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim AREA_PLAN_EDIT As IFieldEdit = CType(AREA_PLAN_Field, IFieldEdit)
        AREA_PLAN_EDIT.Length = 5
        AREA_PLAN_EDIT.Name = "AREA_PLAN_ABBREVIATION"
        AREA_PLAN_EDIT.AliasName = "AREA_PLAN_ABBREVIATION"
        AREA_PLAN_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(AREA_PLAN_Field)

        ' The LIMIT1 block begins here with street name, distance, units, direction, pair names,
        ' X/Y link, X/Y pair names, X/Y route name, pair measure, multiplier, clarify and spread.
        ' The LIMIT2 block repeats the same sequence.
        Dim LIMIT1_STREET_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_STREET_NAME_EDIT As IFieldEdit = CType(LIMIT1_STREET_NAME_Field, IFieldEdit)
        LIMIT1_STREET_NAME_EDIT.Length = 50
        LIMIT1_STREET_NAME_EDIT.Name = "LIMIT1_STREET_NAME"
        LIMIT1_STREET_NAME_EDIT.AliasName = "LIMIT1_STREET_NAME"
        LIMIT1_STREET_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_STREET_NAME_Field)

        Dim LIMIT1_DISTANCE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_DISTANCE_EDIT As IFieldEdit = CType(LIMIT1_DISTANCE_Field, IFieldEdit)
        LIMIT1_DISTANCE_EDIT.Name = "LIMIT1_DISTANCE"
        LIMIT1_DISTANCE_EDIT.AliasName = "LIMIT1_DISTANCE"
        LIMIT1_DISTANCE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT1_DISTANCE_Field)

        Dim LIMIT1_UNITS_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_UNITS_EDIT As IFieldEdit = CType(LIMIT1_UNITS_Field, IFieldEdit)
        LIMIT1_UNITS_EDIT.Length = 50
        LIMIT1_UNITS_EDIT.Name = "LIMIT1_UNITS"
        LIMIT1_UNITS_EDIT.AliasName = "LIMIT1_UNITS"
        LIMIT1_UNITS_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_UNITS_Field)

        Dim LIMIT1_DIRECTION_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_DIRECTION_EDIT As IFieldEdit = CType(LIMIT1_DIRECTION_Field, IFieldEdit)
        LIMIT1_DIRECTION_EDIT.Length = 5
        LIMIT1_DIRECTION_EDIT.Name = "LIMIT1_DIRECTION"
        LIMIT1_DIRECTION_EDIT.AliasName = "LIMIT1_DIRECTION"
        LIMIT1_DIRECTION_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_DIRECTION_Field)

        Dim LIMIT1_PAIR_NAMES_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_PAIR_NAMES_EDIT As IFieldEdit = CType(LIMIT1_PAIR_NAMES_Field, IFieldEdit)
        LIMIT1_PAIR_NAMES_EDIT.Length = 100
        LIMIT1_PAIR_NAMES_EDIT.Name = "LIMIT1_PAIR_NAMES"
        LIMIT1_PAIR_NAMES_EDIT.AliasName = "LIMIT1_PAIR_NAMES"
        LIMIT1_PAIR_NAMES_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_PAIR_NAMES_Field)

        ' A length of 28 fits a link made of two braced 12-character coordinates, e.g.
        ' "{7038386.3775}{2177082.9116}".
        Dim LIMIT1_X_Y_LINK_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_X_Y_LINK_EDIT As IFieldEdit = CType(LIMIT1_X_Y_LINK_Field, IFieldEdit)
        LIMIT1_X_Y_LINK_EDIT.Length = 28
        LIMIT1_X_Y_LINK_EDIT.Name = "LIMIT1_X_Y_LINK"
        LIMIT1_X_Y_LINK_EDIT.AliasName = "LIMIT1_X_Y_LINK"
        LIMIT1_X_Y_LINK_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_X_Y_LINK_Field)

        Dim LIMIT1_X_Y_PAIR_NAMES_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_X_Y_PAIR_NAMES_EDIT As IFieldEdit = CType(LIMIT1_X_Y_PAIR_NAMES_Field, IFieldEdit)
        LIMIT1_X_Y_PAIR_NAMES_EDIT.Length = 120
        LIMIT1_X_Y_PAIR_NAMES_EDIT.Name = "LIMIT1_X_Y_PAIR_NAMES"
        LIMIT1_X_Y_PAIR_NAMES_EDIT.AliasName = "LIMIT1_X_Y_PAIR_NAMES"
        LIMIT1_X_Y_PAIR_NAMES_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_X_Y_PAIR_NAMES_Field)

        Dim LIMIT1_X_Y_ROUTE_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_X_Y_ROUTE_NAME_EDIT As IFieldEdit = CType(LIMIT1_X_Y_ROUTE_NAME_Field, IFieldEdit)
        LIMIT1_X_Y_ROUTE_NAME_EDIT.Length = 90
        LIMIT1_X_Y_ROUTE_NAME_EDIT.Name = "LIMIT1_X_Y_ROUTE_NAME"
        LIMIT1_X_Y_ROUTE_NAME_EDIT.AliasName = "LIMIT1_X_Y_ROUTE_NAME"
        LIMIT1_X_Y_ROUTE_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_X_Y_ROUTE_NAME_Field)

        Dim LIMIT1_PAIR_MEASURE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_PAIR_MEASURE_EDIT As IFieldEdit = CType(LIMIT1_PAIR_MEASURE_Field, IFieldEdit)
        LIMIT1_PAIR_MEASURE_EDIT.Name = "LIMIT1_PAIR_MEASURE"
        LIMIT1_PAIR_MEASURE_EDIT.AliasName = "LIMIT1_PAIR_MEASURE"
        LIMIT1_PAIR_MEASURE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT1_PAIR_MEASURE_Field)

        ' The multipliers are doubles. The seed row uses 1 for the first limit and -1 for the
        ' second.
        Dim LIMIT1_MULTIPLIER_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_MULTIPLIER_EDIT As IFieldEdit = CType(LIMIT1_MULTIPLIER_Field, IFieldEdit)
        LIMIT1_MULTIPLIER_EDIT.Name = "LIMIT1_MULTIPLIER"
        LIMIT1_MULTIPLIER_EDIT.AliasName = "LIMIT1_MULTIPLIER"
        LIMIT1_MULTIPLIER_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT1_MULTIPLIER_Field)

        Dim LIMIT1_PAIR_CLARIFY_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_PAIR_CLARIFY_EDIT As IFieldEdit = CType(LIMIT1_PAIR_CLARIFY_Field, IFieldEdit)
        LIMIT1_PAIR_CLARIFY_EDIT.Length = 5
        LIMIT1_PAIR_CLARIFY_EDIT.Name = "LIMIT1_PAIR_CLARIFY"
        LIMIT1_PAIR_CLARIFY_EDIT.AliasName = "LIMIT1_PAIR_CLARIFY"
        LIMIT1_PAIR_CLARIFY_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT1_PAIR_CLARIFY_Field)

        Dim LIMIT1_PAIR_SPREAD_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT1_PAIR_SPREAD_EDIT As IFieldEdit = CType(LIMIT1_PAIR_SPREAD_Field, IFieldEdit)
        LIMIT1_PAIR_SPREAD_EDIT.Name = "LIMIT1_PAIR_SPREAD"
        LIMIT1_PAIR_SPREAD_EDIT.AliasName = "LIMIT1_PAIR_SPREAD"
        LIMIT1_PAIR_SPREAD_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT1_PAIR_SPREAD_Field)

        ' The LIMIT2 block mirrors LIMIT1 field for field, with the same types and lengths, so
        ' index n in one block matches n+12 in the other.
        Dim LIMIT2_STREET_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_STREET_NAME_EDIT As IFieldEdit = CType(LIMIT2_STREET_NAME_Field, IFieldEdit)
        LIMIT2_STREET_NAME_EDIT.Length = 50
        LIMIT2_STREET_NAME_EDIT.Name = "LIMIT2_STREET_NAME"
        LIMIT2_STREET_NAME_EDIT.AliasName = "LIMIT2_STREET_NAME"
        LIMIT2_STREET_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_STREET_NAME_Field)

        Dim LIMIT2_DISTANCE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_DISTANCE_EDIT As IFieldEdit = CType(LIMIT2_DISTANCE_Field, IFieldEdit)
        LIMIT2_DISTANCE_EDIT.Name = "LIMIT2_DISTANCE"
        LIMIT2_DISTANCE_EDIT.AliasName = "LIMIT2_DISTANCE"
        LIMIT2_DISTANCE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT2_DISTANCE_Field)

        Dim LIMIT2_UNITS_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_UNITS_EDIT As IFieldEdit = CType(LIMIT2_UNITS_Field, IFieldEdit)
        LIMIT2_UNITS_EDIT.Length = 50
        LIMIT2_UNITS_EDIT.Name = "LIMIT2_UNITS"
        LIMIT2_UNITS_EDIT.AliasName = "LIMIT2_UNITS"
        LIMIT2_UNITS_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_UNITS_Field)

        Dim LIMIT2_DIRECTION_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_DIRECTION_EDIT As IFieldEdit = CType(LIMIT2_DIRECTION_Field, IFieldEdit)
        LIMIT2_DIRECTION_EDIT.Length = 5
        LIMIT2_DIRECTION_EDIT.Name = "LIMIT2_DIRECTION"
        LIMIT2_DIRECTION_EDIT.AliasName = "LIMIT2_DIRECTION"
        LIMIT2_DIRECTION_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_DIRECTION_Field)

        Dim LIMIT2_PAIR_NAMES_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_PAIR_NAMES_EDIT As IFieldEdit = CType(LIMIT2_PAIR_NAMES_Field, IFieldEdit)
        LIMIT2_PAIR_NAMES_EDIT.Length = 100
        LIMIT2_PAIR_NAMES_EDIT.Name = "LIMIT2_PAIR_NAMES"
        LIMIT2_PAIR_NAMES_EDIT.AliasName = "LIMIT2_PAIR_NAMES"
        LIMIT2_PAIR_NAMES_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_PAIR_NAMES_Field)

        Dim LIMIT2_X_Y_LINK_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_X_Y_LINK_EDIT As IFieldEdit = CType(LIMIT2_X_Y_LINK_Field, IFieldEdit)
        LIMIT2_X_Y_LINK_EDIT.Length = 28
        LIMIT2_X_Y_LINK_EDIT.Name = "LIMIT2_X_Y_LINK"
        LIMIT2_X_Y_LINK_EDIT.AliasName = "LIMIT2_X_Y_LINK"
        LIMIT2_X_Y_LINK_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_X_Y_LINK_Field)

        Dim LIMIT2_X_Y_PAIR_NAMES_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_X_Y_PAIR_NAMES_EDIT As IFieldEdit = CType(LIMIT2_X_Y_PAIR_NAMES_Field, IFieldEdit)
        LIMIT2_X_Y_PAIR_NAMES_EDIT.Length = 120
        LIMIT2_X_Y_PAIR_NAMES_EDIT.Name = "LIMIT2_X_Y_PAIR_NAMES"
        LIMIT2_X_Y_PAIR_NAMES_EDIT.AliasName = "LIMIT2_X_Y_PAIR_NAMES"
        LIMIT2_X_Y_PAIR_NAMES_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_X_Y_PAIR_NAMES_Field)

        Dim LIMIT2_X_Y_ROUTE_NAME_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_X_Y_ROUTE_NAME_EDIT As IFieldEdit = CType(LIMIT2_X_Y_ROUTE_NAME_Field, IFieldEdit)
        LIMIT2_X_Y_ROUTE_NAME_EDIT.Length = 90
        LIMIT2_X_Y_ROUTE_NAME_EDIT.Name = "LIMIT2_X_Y_ROUTE_NAME"
        LIMIT2_X_Y_ROUTE_NAME_EDIT.AliasName = "LIMIT2_X_Y_ROUTE_NAME"
        LIMIT2_X_Y_ROUTE_NAME_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_X_Y_ROUTE_NAME_Field)

        Dim LIMIT2_PAIR_MEASURE_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_PAIR_MEASURE_EDIT As IFieldEdit = CType(LIMIT2_PAIR_MEASURE_Field, IFieldEdit)
        LIMIT2_PAIR_MEASURE_EDIT.Name = "LIMIT2_PAIR_MEASURE"
        LIMIT2_PAIR_MEASURE_EDIT.AliasName = "LIMIT2_PAIR_MEASURE"
        LIMIT2_PAIR_MEASURE_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT2_PAIR_MEASURE_Field)

        Dim LIMIT2_MULTIPLIER_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_MULTIPLIER_EDIT As IFieldEdit = CType(LIMIT2_MULTIPLIER_Field, IFieldEdit)
        LIMIT2_MULTIPLIER_EDIT.Name = "LIMIT2_MULTIPLIER"
        LIMIT2_MULTIPLIER_EDIT.AliasName = "LIMIT2_MULTIPLIER"
        LIMIT2_MULTIPLIER_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT2_MULTIPLIER_Field)

        Dim LIMIT2_PAIR_CLARIFY_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_PAIR_CLARIFY_EDIT As IFieldEdit = CType(LIMIT2_PAIR_CLARIFY_Field, IFieldEdit)
        LIMIT2_PAIR_CLARIFY_EDIT.Length = 5
        LIMIT2_PAIR_CLARIFY_EDIT.Name = "LIMIT2_PAIR_CLARIFY"
        LIMIT2_PAIR_CLARIFY_EDIT.AliasName = "LIMIT2_PAIR_CLARIFY"
        LIMIT2_PAIR_CLARIFY_EDIT.Type = esriFieldType.esriFieldTypeString
        fieldsEdit.AddField(LIMIT2_PAIR_CLARIFY_Field)

        Dim LIMIT2_PAIR_SPREAD_Field As IField = New ESRI.ArcGIS.Geodatabase.Field
        Dim LIMIT2_PAIR_SPREAD_EDIT As IFieldEdit = CType(LIMIT2_PAIR_SPREAD_Field, IFieldEdit)
        LIMIT2_PAIR_SPREAD_EDIT.Name = "LIMIT2_PAIR_SPREAD"
        LIMIT2_PAIR_SPREAD_EDIT.AliasName = "LIMIT2_PAIR_SPREAD"
        LIMIT2_PAIR_SPREAD_EDIT.Type = esriFieldType.esriFieldTypeDouble
        fieldsEdit.AddField(LIMIT2_PAIR_SPREAD_Field)

        Return fields

    End Function

#End Region

#Region " Create Route Event Layer "

    ''' <summary>
    ''' Passes seven positional arguments to the Linear Referencing tool MakeRouteEventLayer_lr.
    ''' They are the route features, the route ID field, the event table, the event properties, the
    ''' output layer name, the offset field and the error-field option. After the tool runs, it
    ''' looks up the output layer by name in the focus map and recolors it. Any failure, including
    ''' in the lookup or recoloring, ends in a message box carrying the exception text and the
    ''' geoprocessor's messages.
    ''' </summary>
    Private Sub MakeRouteEventLayer()

        Dim pGeoprocessor As ESRI.ArcGIS.Geoprocessing.IGeoProcessor2 = New ESRI.ArcGIS.Geoprocessing.GeoProcessor
        ' Allows a repeated run to replace an existing "Search Segment" output instead of failing
        ' because the name is taken.
        pGeoprocessor.OverwriteOutput = True

        Dim Params As ESRI.ArcGIS.esriSystem.IVariantArray = New ESRI.ArcGIS.esriSystem.VarArray

        Dim sMsg As Object = Nothing

        Try

            Params.Add("Search Routes") ' Name of the route feature class
            Params.Add("ROUTE_NAME")
            ' The event table path is the geoprocessor's current workspace environment plus
            ' "\Search_Segment". If that environment is unset, VB string concatenation treats the
            ' Nothing as empty and yields just "\Search_Segment".
            Params.Add(pGeoprocessor.GetEnvironmentValue("workspace") & "\Search_Segment")
            ' The format is the route ID field, then the LINE event type, then the from-measure
            ' and to-measure fields. This makes each table row a line segment between
            ' LIMIT1_MEASURE and LIMIT2_MEASURE on the route whose name matches ROUTE_NAME.
            Params.Add("ROUTE_NAME LINE LIMIT1_MEASURE LIMIT2_MEASURE")
            Params.Add("Search Segment")
            ' "#" skips the optional offset-field argument while keeping the next argument in its
            ' position. "ERROR_FIELD" then asks the tool to add a field reporting each event's
            ' location error.
            Params.Add("#")
            Params.Add("ERROR_FIELD")
            pGeoprocessor.Execute("MakeRouteEventLayer_lr", Params, Nothing)

            Dim pActiveView As IActiveView = CType(My.ArcMap.Document.FocusMap, IActiveView)

            Dim iLayerIndex As Integer = -1
            Dim pFLayer As IFeatureLayer = Nothing


            ' The name looked up here must match the output layer name passed at 385; otherwise
            ' the recolor step receives whatever the lookup returns for a name not found.
            iLayerIndex = GetIndexNumberFromLayerName(pActiveView, "Search Segment")
            pFLayer = GetFeatureLayerFromLayerIndexNumber(pActiveView, iLayerIndex)
            ChangeLineColor(pFLayer)

        Catch ex As Exception
            ' The message pairs the .NET exception with the tool's own messages, which usually
            ' explain a geoprocessing failure better than the exception alone.
            MessageBox.Show(ex.Message & vbNewLine & pGeoprocessor.GetMessages(sMsg), "Make Route Event Layer error")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the workspace path of a layer that implements IDataset, and Nothing for a null layer
    ''' or one without a dataset interface. Callers must handle the Nothing case.
    ''' </summary>
    Public Function GetPathForALayer(ByVal layer As ILayer) As String

        If layer Is Nothing OrElse Not TypeOf layer Is IDataset Then
            Return Nothing
        End If

        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset = CType(layer, ESRI.ArcGIS.Geodatabase.IDataset)

        Return pDataset.Workspace.PathName

    End Function

    Public Sub ChangeLineColor(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer)

        Dim pGeoFLayer As ESRI.ArcGIS.Carto.IGeoFeatureLayer = CType(pFLayer, IGeoFeatureLayer)

        ' create new color
        Dim pNewColor As ESRI.ArcGIS.Display.IRgbColor = New ESRI.ArcGIS.Display.RgbColor

        pNewColor.Red = 230
        pNewColor.Green = 0
        pNewColor.Blue = 169

        Dim pSimpleRenderer As ESRI.ArcGIS.Carto.ISimpleRenderer = CType(pGeoFLayer.Renderer, ESRI.ArcGIS.Carto.ISimpleRenderer)
        Dim pSimpleLine As ISimpleLineSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbol

        pSimpleLine.Color = pNewColor
        pSimpleLine.Width = 6 ' Size
        pSimpleRenderer.Symbol = pSimpleLine
        ' The renderer is reassigned after its symbol changes so the layer holds the updated
        ' renderer object.
        pGeoFLayer.Renderer = CType(pSimpleRenderer, IFeatureRenderer)

    End Sub

#End Region

#Region "cboPrimaryRoads & cboRoutes Events"


    ''' <summary>
    ''' Upper-cases every typed character in the four road combos. Typed text then compares equal to
    ''' upper-case item text in the Contains test of the Validating handler, which is case-sensitive
    ''' for string items.
    ''' </summary>
    Private Sub cboPrimaryRoads_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboCrossStreet2.KeyPress, _
                                                                                                                            cboCrossStreet1.KeyPress, _
                                                                                                                            cboRoutes.KeyPress, _
                                                                                                                            cboPrimaryRoads.KeyPress

        e.KeyChar = UCase(e.KeyChar)

    End Sub

    ''' <summary>
    ''' Choosing a primary road stores it and rebuilds the route list through GetRoutesList. The
    ''' route box turns powder blue when it ends up with more than one route, and white with one or
    ''' none. For example, two routes give blue and a single route gives white. Empty text, or text
    ''' that compares at or below a single space, is ignored.
    ''' </summary>
    Private Sub cboPrimaryRoads_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPrimaryRoads.SelectedValueChanged

        If m_FormLoaded = False Then Exit Sub
        If cboPrimaryRoads.Text <= " " Then Exit Sub

        m_strPrimary = cboPrimaryRoads.Text
        GetRoutesList()
        If cboRoutes.Items.Count > 1 Then
            cboRoutes.BackColor = Color.PowderBlue
        Else
            cboRoutes.BackColor = Color.FromArgb(255, 255, 255)
        End If

    End Sub

    ''' <summary>
    ''' The cross-street lists are rebuilt before either limit is recomputed, so GetCrossStreet1 and
    ''' GetCrossStreet2 run against the lists for the newly chosen route.
    ''' </summary>
    Private Sub cboRoutes_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRoutes.SelectedValueChanged

        If m_FormLoaded = False Then Exit Sub
        If cboRoutes.Text <= " " Then Exit Sub

        m_strRoute = cboRoutes.Text
        GetCrossStreetLists()
        GetCrossStreet1()
        GetCrossStreet2()

    End Sub

#End Region

#Region "cboCrossStreet1 Events"

    ''' <summary>
    ''' Only the first limit is recomputed; the second limit keeps its current street.
    ''' </summary>
    Private Sub cboCrossStreet1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCrossStreet1.SelectedValueChanged
        If m_FormLoaded = False Then Exit Sub
        If cboCrossStreet1.Text <= " " Then Exit Sub

        m_strLimit1_Street_Name = cboCrossStreet1.Text
        GetCrossStreet1()

    End Sub

    ''' <summary>
    ''' A value equal to the stored m_dLimit1_Offset is ignored, so re-setting the same number does
    ''' no work. Otherwise GetOffset1 runs before GetCrossStreet1, which recomputes the limit with
    ''' the new offset.
    ''' </summary>
    Private Sub nbxDistance1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nbxDistance1.ValueChanged
        If m_FormLoaded = False Then Exit Sub
        If Convert.ToDouble(nbxDistance1.Value) = m_dLimit1_Offset Then Exit Sub

        GetOffset1()
        GetCrossStreet1()

    End Sub

    ''' <summary>
    ''' Nothing happens when the chosen direction matches the stored one; otherwise the direction is
    ''' stored and the first limit recomputed.
    ''' </summary>
    Private Sub cboDirection1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDirection1.SelectedValueChanged
        If m_FormLoaded = False Then Exit Sub
        If cboDirection1.Text = m_strLimit1_Direction Then Exit Sub

        m_strLimit1_Direction = cboDirection1.Text
        GetCrossStreet1()

    End Sub

#End Region

#Region "cboCrossStreet2 Events"

    Private Sub cboCrossStreet2_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCrossStreet2.SelectedValueChanged
        If m_FormLoaded = False Then Exit Sub
        If cboCrossStreet2.Text <= " " Then Exit Sub

        m_strLimit2_Street_Name = cboCrossStreet2.Text
        GetCrossStreet2()

    End Sub

    ''' <summary>
    ''' Mirrors nbxDistance1_ValueChanged for the second limit, comparing against m_dLimit2_Offset.
    ''' </summary>
    Private Sub nbxDistance2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nbxDistance2.ValueChanged
        If m_FormLoaded = False Then Exit Sub
        If Convert.ToDouble(nbxDistance2.Value) = m_dLimit2_Offset Then Exit Sub

        GetOffset2()
        GetCrossStreet2()

    End Sub

    Private Sub cboDirection2_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDirection2.SelectedValueChanged
        If m_FormLoaded = False Then Exit Sub
        If cboDirection2.Text = m_strLimit2_Direction Then Exit Sub

        m_strLimit2_Direction = cboDirection2.Text
        GetCrossStreet2()

    End Sub

#End Region

    ''' <summary>
    ''' Keeps focus in a road combo while its text is not one of its items. For example, "10TH AV"
    ''' against the items {"10TH AVE"} is refused. A combo with no items accepts any text, including
    ''' an empty one.
    ''' </summary>
    Private Sub cboPrimaryRoads_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboCrossStreet2.Validating, _
                                                                                                                            cboCrossStreet1.Validating, _
                                                                                                                            cboRoutes.Validating, _
                                                                                                                            cboPrimaryRoads.Validating

        Dim MyCombo As ComboBox
        MyCombo = CType(sender, ComboBox)

        If Not (MyCombo.Items.Contains(MyCombo.Text)) And (MyCombo.Items.Count > 0) Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Both limits share one unit. When the stored unit is "Miles" and a different one is chosen,
    ''' the distances are multiplied by 5280 and shown as feet. Any other change is treated as a
    ''' switch to miles, dividing by 5280. For example, 0.5 miles becomes 2640 feet. The max-offset
    ''' labels show m_dMaxOffset1 and m_dMaxOffset2 unchanged in the feet branch and divided by 5280
    ''' in the miles branch, so those fields hold feet. With a max offset of 10560, the label reads
    ''' 10560 in feet and 2 in miles.
    ''' </summary>
    Private Sub cboUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUnits.SelectedIndexChanged
        If m_FormLoaded = False Then Exit Sub
        If Not m_strLimit1_Units = cboUnits.Text Then
            If m_strLimit1_Units = "Miles" Then
                ' The unit fields change before the values are rescaled, so any ValueChanged
                ' handler raised by the assignments below reads the new unit.
                m_strLimit1_Units = cboUnits.Text
                m_strLimit2_Units = cboUnits.Text
                nbxDistance1.Format = "#,##0.00 Feet"
                nbxDistance2.Format = "#,##0.00 Feet"
                nbxDistance1.Value() = nbxDistance1.Value * 5280
                nbxDistance2.Value() = nbxDistance2.Value * 5280
                lblMaxOffset1.Text = Math.Round((m_dMaxOffset1), 4).ToString
                lblMaxOffset2.Text = Math.Round((m_dMaxOffset2), 4).ToString
                Exit Sub
            Else
                m_strLimit1_Units = cboUnits.Text
                m_strLimit2_Units = cboUnits.Text
                nbxDistance1.Format = "#,##0.00 Miles"
                nbxDistance2.Format = "#,##0.00 Miles"
                nbxDistance1.Value() = nbxDistance1.Value / 5280
                nbxDistance2.Value() = nbxDistance2.Value / 5280
                ' Eight decimals are kept in miles, against four in feet, so small foot distances
                ' do not round to zero once divided by 5280.
                lblMaxOffset1.Text = Math.Round((m_dMaxOffset1 / 5280), 8).ToString
                lblMaxOffset2.Text = Math.Round((m_dMaxOffset2 / 5280), 8).ToString
            End If
        End If

    End Sub

End Class
