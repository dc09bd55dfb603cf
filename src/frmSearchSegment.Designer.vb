Partial Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.chkRotate = New System.Windows.Forms.CheckBox()
        Me.lblMeasLength = New System.Windows.Forms.Label()
        Me.lblOffset2Measure = New System.Windows.Forms.Label()
        Me.lblPairNames2Measure = New System.Windows.Forms.Label()
        Me.lblOffset1Measure = New System.Windows.Forms.Label()
        Me.lblPairNames1Measure = New System.Windows.Forms.Label()
        Me.lblDistanceUnits = New System.Windows.Forms.Label()
        Me.lblRouteName = New System.Windows.Forms.Label()
        Me.lblPrimaryStreet = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbxLimit2 = New System.Windows.Forms.GroupBox()
        Me.lblMax2 = New System.Windows.Forms.Label()
        Me.lblMaxOffset2 = New System.Windows.Forms.Label()
        Me.nbxDistance2 = New SearchRoadSegment1.NumberBox(Me.components)
        Me.lblDirection2 = New System.Windows.Forms.Label()
        Me.lblDistance2 = New System.Windows.Forms.Label()
        Me.lblCrossStreet2 = New System.Windows.Forms.Label()
        Me.cboDirection2 = New System.Windows.Forms.ComboBox()
        Me.cboCrossStreet2 = New System.Windows.Forms.ComboBox()
        Me.gbxLimit1 = New System.Windows.Forms.GroupBox()
        Me.lblMax1 = New System.Windows.Forms.Label()
        Me.lblMaxOffset1 = New System.Windows.Forms.Label()
        Me.nbxDistance1 = New SearchRoadSegment1.NumberBox(Me.components)
        Me.lblDirection1 = New System.Windows.Forms.Label()
        Me.lblDistance1 = New System.Windows.Forms.Label()
        Me.lblCrossStreet1 = New System.Windows.Forms.Label()
        Me.cboDirection1 = New System.Windows.Forms.ComboBox()
        Me.cboCrossStreet1 = New System.Windows.Forms.ComboBox()
        Me.cboUnits = New System.Windows.Forms.ComboBox()
        Me.cboRoutes = New System.Windows.Forms.ComboBox()
        Me.cboPrimaryRoads = New System.Windows.Forms.ComboBox()
        Me.nbxMeasureLengthMiles = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxOffsetMeasure2Miles = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxPairMeasure2Miles = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxOffsetMeasure1Miles = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxPairMeasure1Miles = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxMeasureLengthFeet = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxOffsetMeasure2Feet = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxPairMeasure2Feet = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxOffsetMeasure1Feet = New SearchRoadSegment1.NumberBox(Me.components)
        Me.nbxPairMeasure1Feet = New SearchRoadSegment1.NumberBox(Me.components)
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.gbxLimit2.SuspendLayout()
        Me.gbxLimit1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkRotate
        '
        Me.chkRotate.AutoSize = True
        Me.chkRotate.Location = New System.Drawing.Point(93, 435)
        Me.chkRotate.Name = "chkRotate"
        Me.chkRotate.Size = New System.Drawing.Size(166, 17)
        Me.chkRotate.TabIndex = 89
        Me.chkRotate.Text = "Rotate Dateframe For Best Fit"
        Me.chkRotate.UseVisualStyleBackColor = True
        '
        'lblMeasLength
        '
        Me.lblMeasLength.AutoSize = True
        Me.lblMeasLength.Location = New System.Drawing.Point(13, 408)
        Me.lblMeasLength.Name = "lblMeasLength"
        Me.lblMeasLength.Size = New System.Drawing.Size(87, 13)
        Me.lblMeasLength.TabIndex = 83
        Me.lblMeasLength.Text = "Measure Length:"
        '
        'lblOffset2Measure
        '
        Me.lblOffset2Measure.AutoSize = True
        Me.lblOffset2Measure.Location = New System.Drawing.Point(13, 382)
        Me.lblOffset2Measure.Name = "lblOffset2Measure"
        Me.lblOffset2Measure.Size = New System.Drawing.Size(91, 13)
        Me.lblOffset2Measure.TabIndex = 82
        Me.lblOffset2Measure.Text = "Offset 2 Measure:"
        '
        'lblPairNames2Measure
        '
        Me.lblPairNames2Measure.AutoSize = True
        Me.lblPairNames2Measure.Location = New System.Drawing.Point(13, 356)
        Me.lblPairNames2Measure.Name = "lblPairNames2Measure"
        Me.lblPairNames2Measure.Size = New System.Drawing.Size(117, 13)
        Me.lblPairNames2Measure.TabIndex = 81
        Me.lblPairNames2Measure.Text = "Pair Names 2 Measure:"
        '
        'lblOffset1Measure
        '
        Me.lblOffset1Measure.AutoSize = True
        Me.lblOffset1Measure.Location = New System.Drawing.Point(13, 330)
        Me.lblOffset1Measure.Name = "lblOffset1Measure"
        Me.lblOffset1Measure.Size = New System.Drawing.Size(91, 13)
        Me.lblOffset1Measure.TabIndex = 80
        Me.lblOffset1Measure.Text = "Offset 1 Measure:"
        '
        'lblPairNames1Measure
        '
        Me.lblPairNames1Measure.AutoSize = True
        Me.lblPairNames1Measure.Location = New System.Drawing.Point(13, 304)
        Me.lblPairNames1Measure.Name = "lblPairNames1Measure"
        Me.lblPairNames1Measure.Size = New System.Drawing.Size(117, 13)
        Me.lblPairNames1Measure.TabIndex = 79
        Me.lblPairNames1Measure.Text = "Pair Names 1 Measure:"
        '
        'lblDistanceUnits
        '
        Me.lblDistanceUnits.AutoSize = True
        Me.lblDistanceUnits.Location = New System.Drawing.Point(8, 58)
        Me.lblDistanceUnits.Name = "lblDistanceUnits"
        Me.lblDistanceUnits.Size = New System.Drawing.Size(79, 13)
        Me.lblDistanceUnits.TabIndex = 78
        Me.lblDistanceUnits.Text = "Distance Units:"
        '
        'lblRouteName
        '
        Me.lblRouteName.AutoSize = True
        Me.lblRouteName.Location = New System.Drawing.Point(8, 34)
        Me.lblRouteName.Name = "lblRouteName"
        Me.lblRouteName.Size = New System.Drawing.Size(70, 13)
        Me.lblRouteName.TabIndex = 77
        Me.lblRouteName.Text = "Route Name:"
        '
        'lblPrimaryStreet
        '
        Me.lblPrimaryStreet.AutoSize = True
        Me.lblPrimaryStreet.Location = New System.Drawing.Point(8, 8)
        Me.lblPrimaryStreet.Name = "lblPrimaryStreet"
        Me.lblPrimaryStreet.Size = New System.Drawing.Size(75, 13)
        Me.lblPrimaryStreet.TabIndex = 76
        Me.lblPrimaryStreet.Text = "Primary Street:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(273, 431)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 75
        Me.cmdCancel.TabStop = False
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'gbxLimit2
        '
        Me.gbxLimit2.Controls.Add(Me.lblMax2)
        Me.gbxLimit2.Controls.Add(Me.lblMaxOffset2)
        Me.gbxLimit2.Controls.Add(Me.nbxDistance2)
        Me.gbxLimit2.Controls.Add(Me.lblDirection2)
        Me.gbxLimit2.Controls.Add(Me.lblDistance2)
        Me.gbxLimit2.Controls.Add(Me.lblCrossStreet2)
        Me.gbxLimit2.Controls.Add(Me.cboDirection2)
        Me.gbxLimit2.Controls.Add(Me.cboCrossStreet2)
        Me.gbxLimit2.Location = New System.Drawing.Point(4, 198)
        Me.gbxLimit2.Name = "gbxLimit2"
        Me.gbxLimit2.Size = New System.Drawing.Size(363, 103)
        Me.gbxLimit2.TabIndex = 73
        Me.gbxLimit2.TabStop = False
        Me.gbxLimit2.Text = "Limit 2"
        '
        'lblMax2
        '
        Me.lblMax2.AutoSize = True
        Me.lblMax2.Location = New System.Drawing.Point(246, 53)
        Me.lblMax2.Name = "lblMax2"
        Me.lblMax2.Size = New System.Drawing.Size(30, 13)
        Me.lblMax2.TabIndex = 17
        Me.lblMax2.Text = "Max:"
        '
        'lblMaxOffset2
        '
        Me.lblMaxOffset2.AutoSize = True
        Me.lblMaxOffset2.Location = New System.Drawing.Point(273, 53)
        Me.lblMaxOffset2.Name = "lblMaxOffset2"
        Me.lblMaxOffset2.Size = New System.Drawing.Size(71, 13)
        Me.lblMaxOffset2.TabIndex = 16
        Me.lblMaxOffset2.Text = "lblMaxOffset2"
        '
        'nbxDistance2
        '
        Me.nbxDistance2.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxDistance2.Format = "#,##0.00' Miles'"
        Me.nbxDistance2.FormatProvider = Nothing
        Me.nbxDistance2.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxDistance2.Location = New System.Drawing.Point(139, 46)
        Me.nbxDistance2.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxDistance2.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxDistance2.Name = "nbxDistance2"
        Me.nbxDistance2.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxDistance2.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxDistance2.Size = New System.Drawing.Size(101, 20)
        Me.nbxDistance2.TabIndex = 15
        Me.nbxDistance2.Text = "0.00 Miles"
        Me.nbxDistance2.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblDirection2
        '
        Me.lblDirection2.AutoSize = True
        Me.lblDirection2.Location = New System.Drawing.Point(9, 78)
        Me.lblDirection2.Name = "lblDirection2"
        Me.lblDirection2.Size = New System.Drawing.Size(92, 13)
        Me.lblDirection2.TabIndex = 14
        Me.lblDirection2.Text = "Offset Direction 2:"
        '
        'lblDistance2
        '
        Me.lblDistance2.AutoSize = True
        Me.lblDistance2.Location = New System.Drawing.Point(9, 49)
        Me.lblDistance2.Name = "lblDistance2"
        Me.lblDistance2.Size = New System.Drawing.Size(92, 13)
        Me.lblDistance2.TabIndex = 13
        Me.lblDistance2.Text = "Offset Distance 2:"
        '
        'lblCrossStreet2
        '
        Me.lblCrossStreet2.AutoSize = True
        Me.lblCrossStreet2.Location = New System.Drawing.Point(9, 23)
        Me.lblCrossStreet2.Name = "lblCrossStreet2"
        Me.lblCrossStreet2.Size = New System.Drawing.Size(76, 13)
        Me.lblCrossStreet2.TabIndex = 12
        Me.lblCrossStreet2.Text = "Cross Street 2:"
        '
        'cboDirection2
        '
        Me.cboDirection2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboDirection2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboDirection2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection2.FormattingEnabled = True
        Me.cboDirection2.Items.AddRange(New Object() {"East", "North", "South", "West"})
        Me.cboDirection2.Location = New System.Drawing.Point(139, 76)
        Me.cboDirection2.Name = "cboDirection2"
        Me.cboDirection2.Size = New System.Drawing.Size(101, 21)
        Me.cboDirection2.TabIndex = 11
        '
        'cboCrossStreet2
        '
        Me.cboCrossStreet2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboCrossStreet2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboCrossStreet2.FormattingEnabled = True
        Me.cboCrossStreet2.Location = New System.Drawing.Point(139, 20)
        Me.cboCrossStreet2.Name = "cboCrossStreet2"
        Me.cboCrossStreet2.Size = New System.Drawing.Size(200, 21)
        Me.cboCrossStreet2.TabIndex = 9
        '
        'gbxLimit1
        '
        Me.gbxLimit1.Controls.Add(Me.lblMax1)
        Me.gbxLimit1.Controls.Add(Me.lblMaxOffset1)
        Me.gbxLimit1.Controls.Add(Me.nbxDistance1)
        Me.gbxLimit1.Controls.Add(Me.lblDirection1)
        Me.gbxLimit1.Controls.Add(Me.lblDistance1)
        Me.gbxLimit1.Controls.Add(Me.lblCrossStreet1)
        Me.gbxLimit1.Controls.Add(Me.cboDirection1)
        Me.gbxLimit1.Controls.Add(Me.cboCrossStreet1)
        Me.gbxLimit1.Location = New System.Drawing.Point(4, 88)
        Me.gbxLimit1.Name = "gbxLimit1"
        Me.gbxLimit1.Size = New System.Drawing.Size(363, 103)
        Me.gbxLimit1.TabIndex = 72
        Me.gbxLimit1.TabStop = False
        Me.gbxLimit1.Text = "Limit 1"
        '
        'lblMax1
        '
        Me.lblMax1.AutoSize = True
        Me.lblMax1.Location = New System.Drawing.Point(246, 54)
        Me.lblMax1.Name = "lblMax1"
        Me.lblMax1.Size = New System.Drawing.Size(30, 13)
        Me.lblMax1.TabIndex = 16
        Me.lblMax1.Text = "Max:"
        '
        'lblMaxOffset1
        '
        Me.lblMaxOffset1.AutoSize = True
        Me.lblMaxOffset1.Location = New System.Drawing.Point(273, 54)
        Me.lblMaxOffset1.Name = "lblMaxOffset1"
        Me.lblMaxOffset1.Size = New System.Drawing.Size(71, 13)
        Me.lblMaxOffset1.TabIndex = 15
        Me.lblMaxOffset1.Text = "lblMaxOffset1"
        '
        'nbxDistance1
        '
        Me.nbxDistance1.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxDistance1.Format = "#,##0.00' Miles'"
        Me.nbxDistance1.FormatProvider = Nothing
        Me.nbxDistance1.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxDistance1.Location = New System.Drawing.Point(139, 47)
        Me.nbxDistance1.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxDistance1.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxDistance1.Name = "nbxDistance1"
        Me.nbxDistance1.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxDistance1.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxDistance1.Size = New System.Drawing.Size(101, 20)
        Me.nbxDistance1.TabIndex = 14
        Me.nbxDistance1.Text = "0.00 Miles"
        Me.nbxDistance1.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblDirection1
        '
        Me.lblDirection1.AutoSize = True
        Me.lblDirection1.Location = New System.Drawing.Point(9, 79)
        Me.lblDirection1.Name = "lblDirection1"
        Me.lblDirection1.Size = New System.Drawing.Size(92, 13)
        Me.lblDirection1.TabIndex = 13
        Me.lblDirection1.Text = "Offset Direction 1:"
        '
        'lblDistance1
        '
        Me.lblDistance1.AutoSize = True
        Me.lblDistance1.Location = New System.Drawing.Point(9, 50)
        Me.lblDistance1.Name = "lblDistance1"
        Me.lblDistance1.Size = New System.Drawing.Size(92, 13)
        Me.lblDistance1.TabIndex = 12
        Me.lblDistance1.Text = "Offset Distance 1:"
        '
        'lblCrossStreet1
        '
        Me.lblCrossStreet1.AutoSize = True
        Me.lblCrossStreet1.Location = New System.Drawing.Point(9, 23)
        Me.lblCrossStreet1.Name = "lblCrossStreet1"
        Me.lblCrossStreet1.Size = New System.Drawing.Size(76, 13)
        Me.lblCrossStreet1.TabIndex = 11
        Me.lblCrossStreet1.Text = "Cross Street 1:"
        '
        'cboDirection1
        '
        Me.cboDirection1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboDirection1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboDirection1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection1.FormattingEnabled = True
        Me.cboDirection1.Items.AddRange(New Object() {"East", "North", "South", "West"})
        Me.cboDirection1.Location = New System.Drawing.Point(139, 76)
        Me.cboDirection1.Name = "cboDirection1"
        Me.cboDirection1.Size = New System.Drawing.Size(101, 21)
        Me.cboDirection1.TabIndex = 8
        '
        'cboCrossStreet1
        '
        Me.cboCrossStreet1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboCrossStreet1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboCrossStreet1.FormattingEnabled = True
        Me.cboCrossStreet1.Location = New System.Drawing.Point(139, 20)
        Me.cboCrossStreet1.Name = "cboCrossStreet1"
        Me.cboCrossStreet1.Size = New System.Drawing.Size(200, 21)
        Me.cboCrossStreet1.TabIndex = 6
        '
        'cboUnits
        '
        Me.cboUnits.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboUnits.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUnits.FormattingEnabled = True
        Me.cboUnits.Items.AddRange(New Object() {"Miles", "Feet"})
        Me.cboUnits.Location = New System.Drawing.Point(138, 59)
        Me.cboUnits.Name = "cboUnits"
        Me.cboUnits.Size = New System.Drawing.Size(101, 21)
        Me.cboUnits.TabIndex = 71
        '
        'cboRoutes
        '
        Me.cboRoutes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboRoutes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboRoutes.FormattingEnabled = True
        Me.cboRoutes.Location = New System.Drawing.Point(138, 32)
        Me.cboRoutes.Name = "cboRoutes"
        Me.cboRoutes.Size = New System.Drawing.Size(200, 21)
        Me.cboRoutes.Sorted = True
        Me.cboRoutes.TabIndex = 70
        '
        'cboPrimaryRoads
        '
        Me.cboPrimaryRoads.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboPrimaryRoads.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboPrimaryRoads.FormattingEnabled = True
        Me.cboPrimaryRoads.Location = New System.Drawing.Point(138, 5)
        Me.cboPrimaryRoads.Name = "cboPrimaryRoads"
        Me.cboPrimaryRoads.Size = New System.Drawing.Size(200, 21)
        Me.cboPrimaryRoads.Sorted = True
        Me.cboPrimaryRoads.TabIndex = 69
        '
        'nbxMeasureLengthMiles
        '
        Me.nbxMeasureLengthMiles.BackColor = System.Drawing.SystemColors.Info
        Me.nbxMeasureLengthMiles.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxMeasureLengthMiles.Format = "#,##0.00' Miles'"
        Me.nbxMeasureLengthMiles.FormatProvider = Nothing
        Me.nbxMeasureLengthMiles.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxMeasureLengthMiles.Location = New System.Drawing.Point(250, 405)
        Me.nbxMeasureLengthMiles.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxMeasureLengthMiles.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxMeasureLengthMiles.Name = "nbxMeasureLengthMiles"
        Me.nbxMeasureLengthMiles.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxMeasureLengthMiles.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxMeasureLengthMiles.ReadOnly = True
        Me.nbxMeasureLengthMiles.Size = New System.Drawing.Size(101, 20)
        Me.nbxMeasureLengthMiles.TabIndex = 94
        Me.nbxMeasureLengthMiles.TabStop = False
        Me.nbxMeasureLengthMiles.Text = "0.00 Miles"
        Me.nbxMeasureLengthMiles.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxOffsetMeasure2Miles
        '
        Me.nbxOffsetMeasure2Miles.BackColor = System.Drawing.SystemColors.Info
        Me.nbxOffsetMeasure2Miles.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxOffsetMeasure2Miles.Format = "#,##0.00' Miles'"
        Me.nbxOffsetMeasure2Miles.FormatProvider = Nothing
        Me.nbxOffsetMeasure2Miles.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure2Miles.Location = New System.Drawing.Point(250, 379)
        Me.nbxOffsetMeasure2Miles.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxOffsetMeasure2Miles.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxOffsetMeasure2Miles.Name = "nbxOffsetMeasure2Miles"
        Me.nbxOffsetMeasure2Miles.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxOffsetMeasure2Miles.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure2Miles.ReadOnly = True
        Me.nbxOffsetMeasure2Miles.Size = New System.Drawing.Size(101, 20)
        Me.nbxOffsetMeasure2Miles.TabIndex = 93
        Me.nbxOffsetMeasure2Miles.TabStop = False
        Me.nbxOffsetMeasure2Miles.Text = "0.00 Miles"
        Me.nbxOffsetMeasure2Miles.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxPairMeasure2Miles
        '
        Me.nbxPairMeasure2Miles.BackColor = System.Drawing.SystemColors.Info
        Me.nbxPairMeasure2Miles.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxPairMeasure2Miles.Format = "#,##0.00' Miles'"
        Me.nbxPairMeasure2Miles.FormatProvider = Nothing
        Me.nbxPairMeasure2Miles.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure2Miles.Location = New System.Drawing.Point(250, 353)
        Me.nbxPairMeasure2Miles.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxPairMeasure2Miles.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxPairMeasure2Miles.Name = "nbxPairMeasure2Miles"
        Me.nbxPairMeasure2Miles.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxPairMeasure2Miles.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure2Miles.ReadOnly = True
        Me.nbxPairMeasure2Miles.Size = New System.Drawing.Size(101, 20)
        Me.nbxPairMeasure2Miles.TabIndex = 92
        Me.nbxPairMeasure2Miles.TabStop = False
        Me.nbxPairMeasure2Miles.Text = "0.00 Miles"
        Me.nbxPairMeasure2Miles.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxOffsetMeasure1Miles
        '
        Me.nbxOffsetMeasure1Miles.BackColor = System.Drawing.SystemColors.Info
        Me.nbxOffsetMeasure1Miles.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxOffsetMeasure1Miles.Format = "#,##0.00' Miles'"
        Me.nbxOffsetMeasure1Miles.FormatProvider = Nothing
        Me.nbxOffsetMeasure1Miles.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure1Miles.Location = New System.Drawing.Point(250, 327)
        Me.nbxOffsetMeasure1Miles.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxOffsetMeasure1Miles.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxOffsetMeasure1Miles.Name = "nbxOffsetMeasure1Miles"
        Me.nbxOffsetMeasure1Miles.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxOffsetMeasure1Miles.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure1Miles.ReadOnly = True
        Me.nbxOffsetMeasure1Miles.Size = New System.Drawing.Size(101, 20)
        Me.nbxOffsetMeasure1Miles.TabIndex = 91
        Me.nbxOffsetMeasure1Miles.TabStop = False
        Me.nbxOffsetMeasure1Miles.Text = "0.00 Miles"
        Me.nbxOffsetMeasure1Miles.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxPairMeasure1Miles
        '
        Me.nbxPairMeasure1Miles.BackColor = System.Drawing.SystemColors.Info
        Me.nbxPairMeasure1Miles.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxPairMeasure1Miles.Format = "#,##0.00' Miles'"
        Me.nbxPairMeasure1Miles.FormatProvider = Nothing
        Me.nbxPairMeasure1Miles.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure1Miles.Location = New System.Drawing.Point(250, 301)
        Me.nbxPairMeasure1Miles.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxPairMeasure1Miles.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxPairMeasure1Miles.Name = "nbxPairMeasure1Miles"
        Me.nbxPairMeasure1Miles.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxPairMeasure1Miles.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure1Miles.ReadOnly = True
        Me.nbxPairMeasure1Miles.Size = New System.Drawing.Size(101, 20)
        Me.nbxPairMeasure1Miles.TabIndex = 90
        Me.nbxPairMeasure1Miles.TabStop = False
        Me.nbxPairMeasure1Miles.Text = "0.00 Miles"
        Me.nbxPairMeasure1Miles.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxMeasureLengthFeet
        '
        Me.nbxMeasureLengthFeet.BackColor = System.Drawing.SystemColors.Info
        Me.nbxMeasureLengthFeet.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxMeasureLengthFeet.Format = "#,##0.00' Feet'"
        Me.nbxMeasureLengthFeet.FormatProvider = Nothing
        Me.nbxMeasureLengthFeet.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxMeasureLengthFeet.Location = New System.Drawing.Point(143, 405)
        Me.nbxMeasureLengthFeet.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxMeasureLengthFeet.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxMeasureLengthFeet.Name = "nbxMeasureLengthFeet"
        Me.nbxMeasureLengthFeet.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxMeasureLengthFeet.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxMeasureLengthFeet.ReadOnly = True
        Me.nbxMeasureLengthFeet.Size = New System.Drawing.Size(101, 20)
        Me.nbxMeasureLengthFeet.TabIndex = 88
        Me.nbxMeasureLengthFeet.TabStop = False
        Me.nbxMeasureLengthFeet.Text = "0.00 Feet"
        Me.nbxMeasureLengthFeet.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxOffsetMeasure2Feet
        '
        Me.nbxOffsetMeasure2Feet.BackColor = System.Drawing.SystemColors.Info
        Me.nbxOffsetMeasure2Feet.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxOffsetMeasure2Feet.Format = "#,##0.00' Feet'"
        Me.nbxOffsetMeasure2Feet.FormatProvider = Nothing
        Me.nbxOffsetMeasure2Feet.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure2Feet.Location = New System.Drawing.Point(143, 379)
        Me.nbxOffsetMeasure2Feet.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxOffsetMeasure2Feet.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxOffsetMeasure2Feet.Name = "nbxOffsetMeasure2Feet"
        Me.nbxOffsetMeasure2Feet.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxOffsetMeasure2Feet.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure2Feet.ReadOnly = True
        Me.nbxOffsetMeasure2Feet.Size = New System.Drawing.Size(101, 20)
        Me.nbxOffsetMeasure2Feet.TabIndex = 87
        Me.nbxOffsetMeasure2Feet.TabStop = False
        Me.nbxOffsetMeasure2Feet.Text = "0.00 Feet"
        Me.nbxOffsetMeasure2Feet.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxPairMeasure2Feet
        '
        Me.nbxPairMeasure2Feet.BackColor = System.Drawing.SystemColors.Info
        Me.nbxPairMeasure2Feet.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxPairMeasure2Feet.Format = "#,##0.00' Feet'"
        Me.nbxPairMeasure2Feet.FormatProvider = Nothing
        Me.nbxPairMeasure2Feet.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure2Feet.Location = New System.Drawing.Point(143, 353)
        Me.nbxPairMeasure2Feet.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxPairMeasure2Feet.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxPairMeasure2Feet.Name = "nbxPairMeasure2Feet"
        Me.nbxPairMeasure2Feet.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxPairMeasure2Feet.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure2Feet.ReadOnly = True
        Me.nbxPairMeasure2Feet.Size = New System.Drawing.Size(101, 20)
        Me.nbxPairMeasure2Feet.TabIndex = 86
        Me.nbxPairMeasure2Feet.TabStop = False
        Me.nbxPairMeasure2Feet.Text = "0.00 Feet"
        Me.nbxPairMeasure2Feet.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxOffsetMeasure1Feet
        '
        Me.nbxOffsetMeasure1Feet.BackColor = System.Drawing.SystemColors.Info
        Me.nbxOffsetMeasure1Feet.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxOffsetMeasure1Feet.Format = "#,##0.00' Feet'"
        Me.nbxOffsetMeasure1Feet.FormatProvider = Nothing
        Me.nbxOffsetMeasure1Feet.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure1Feet.Location = New System.Drawing.Point(143, 327)
        Me.nbxOffsetMeasure1Feet.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxOffsetMeasure1Feet.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxOffsetMeasure1Feet.Name = "nbxOffsetMeasure1Feet"
        Me.nbxOffsetMeasure1Feet.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxOffsetMeasure1Feet.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxOffsetMeasure1Feet.ReadOnly = True
        Me.nbxOffsetMeasure1Feet.Size = New System.Drawing.Size(101, 20)
        Me.nbxOffsetMeasure1Feet.TabIndex = 85
        Me.nbxOffsetMeasure1Feet.TabStop = False
        Me.nbxOffsetMeasure1Feet.Text = "0.00 Feet"
        Me.nbxOffsetMeasure1Feet.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nbxPairMeasure1Feet
        '
        Me.nbxPairMeasure1Feet.BackColor = System.Drawing.SystemColors.Info
        Me.nbxPairMeasure1Feet.BlankMode = SearchRoadSegment1.NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd
        Me.nbxPairMeasure1Feet.Format = "#,##0.00' Feet'"
        Me.nbxPairMeasure1Feet.FormatProvider = Nothing
        Me.nbxPairMeasure1Feet.InputOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure1Feet.Location = New System.Drawing.Point(143, 301)
        Me.nbxPairMeasure1Feet.Maximum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, 0})
        Me.nbxPairMeasure1Feet.Minimum = New Decimal(New Integer() {-1744830464, 1364693707, -12368715, -2147483648})
        Me.nbxPairMeasure1Feet.Name = "nbxPairMeasure1Feet"
        Me.nbxPairMeasure1Feet.NullableValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nbxPairMeasure1Feet.PropSetOutOfRangeMode = SearchRoadSegment1.NumberBox.OutOfRangeModes.Accept
        Me.nbxPairMeasure1Feet.ReadOnly = True
        Me.nbxPairMeasure1Feet.Size = New System.Drawing.Size(101, 20)
        Me.nbxPairMeasure1Feet.TabIndex = 84
        Me.nbxPairMeasure1Feet.TabStop = False
        Me.nbxPairMeasure1Feet.Text = "0.00 Feet"
        Me.nbxPairMeasure1Feet.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'cmdSubmit
        '
        Me.cmdSubmit.Location = New System.Drawing.Point(12, 429)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.Size = New System.Drawing.Size(75, 23)
        Me.cmdSubmit.TabIndex = 95
        Me.cmdSubmit.Text = "Submit"
        Me.cmdSubmit.UseVisualStyleBackColor = True
        '
        'frmSearchSegment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(370, 466)
        Me.Controls.Add(Me.cmdSubmit)
        Me.Controls.Add(Me.nbxMeasureLengthMiles)
        Me.Controls.Add(Me.nbxOffsetMeasure2Miles)
        Me.Controls.Add(Me.nbxPairMeasure2Miles)
        Me.Controls.Add(Me.nbxOffsetMeasure1Miles)
        Me.Controls.Add(Me.nbxPairMeasure1Miles)
        Me.Controls.Add(Me.chkRotate)
        Me.Controls.Add(Me.nbxMeasureLengthFeet)
        Me.Controls.Add(Me.nbxOffsetMeasure2Feet)
        Me.Controls.Add(Me.nbxPairMeasure2Feet)
        Me.Controls.Add(Me.nbxOffsetMeasure1Feet)
        Me.Controls.Add(Me.nbxPairMeasure1Feet)
        Me.Controls.Add(Me.lblMeasLength)
        Me.Controls.Add(Me.lblOffset2Measure)
        Me.Controls.Add(Me.lblPairNames2Measure)
        Me.Controls.Add(Me.lblOffset1Measure)
        Me.Controls.Add(Me.lblPairNames1Measure)
        Me.Controls.Add(Me.lblDistanceUnits)
        Me.Controls.Add(Me.lblRouteName)
        Me.Controls.Add(Me.lblPrimaryStreet)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.gbxLimit2)
        Me.Controls.Add(Me.gbxLimit1)
        Me.Controls.Add(Me.cboUnits)
        Me.Controls.Add(Me.cboRoutes)
        Me.Controls.Add(Me.cboPrimaryRoads)
        Me.Name = "frmSearchSegment"
        Me.Text = "Search for Road Segment"
        Me.gbxLimit2.ResumeLayout(False)
        Me.gbxLimit2.PerformLayout()
        Me.gbxLimit1.ResumeLayout(False)
        Me.gbxLimit1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
