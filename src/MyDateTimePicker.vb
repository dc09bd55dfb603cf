Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
'''     This is the Visual contol that holds all the other items
''' </summary>
Public Class MyDateTimePicker
    Inherits DateTimePicker

    ''' <summary>
    ''' Panel laid over the picker's own text area that hosts m_MTB. It starts 34 pixels narrower
    ''' than the client area and is later resized by adjustSizes from a pixel scan of the rendered
    ''' control.
    ''' </summary>
    Private m_Pnl As Panel
    ''' <summary>
    ''' The editable box the user actually types in. The Text, Value, TabStop, Modified and Mask
    ''' members of this class read or write it, and it holds a back reference to this picker in
    ''' m_DTP.
    ''' </summary>
    Private m_MTB As DateTimePickerMaskedTextBox
    ''' <summary>
    ''' Set by OnKeyPress when the last key was Escape and cleared by OnDropDown. While it is true,
    ''' OnCloseUp does not copy the calendar choice into the text box, and the text box's OnEnter
    ''' restores the text it had on entry and then clears the flag.
    ''' </summary>
    Private m_bCalAbort As Boolean = False
    ''' <summary>
    ''' True from OnDropDown until OnCloseUp. While set, OnTextChanged does not mirror base text
    ''' changes into the text box, and the text box's two-argument DelegateMethod does not try to
    ''' reopen the calendar.
    ''' </summary>
    Private m_bInCal As Boolean = False

#Region "Initialize the Control"

    ''' <summary>
    ''' Builds the panel first because its size is used to size and vertically centre the text box.
    ''' The text box is created empty, so ShowDate(False) returns "" and the control starts with no
    ''' date, which Value reports as Date.MinValue.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_Pnl = New Panel
        With m_Pnl
            .Top = 1
            .Left = 1
            .Height = ClientRectangle.Height
            ' The 34 pixels left uncovered on the right keep the native drop-down button visible
            ' and clickable next to the panel.
            .Width = ClientRectangle.Width - 34
            ' Right is left out of the anchor so the width follows only the explicit values set by
            ' adjustSizes; top and bottom anchoring lets the height follow the picker.
            .Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Bottom) _
                                Or AnchorStyles.Left), AnchorStyles)
            ' The window colour makes the panel match the edit area it hides.
            .BackColor = SystemColors.Window
            .Name = "pnl"
            .Margin = New Padding(0)
            .Padding = New Padding(0)
        End With
        Controls.Add(m_Pnl)

        ' The text box is created before ShowDate is called below, because ShowDate reads
        ' m_MTB.TextLength.
        m_MTB = New DateTimePickerMaskedTextBox()
        With m_MTB
            .AutoSize = True
            ' Anchored on all four sides so the text box stretches with the panel when adjustSizes
            ' or the Font setter resizes it.
            .Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
                                Or AnchorStyles.Left) _
                                Or AnchorStyles.Right), AnchorStyles)
            .BorderStyle = BorderStyle.None
            .Size = New Size(m_Pnl.Width - 2, m_Pnl.Height - 0)
            ' Transparent background shows the panel's window colour behind the borderless box.
            .BackColor = Color.Transparent
            .Font = Me.Font
            ' Centres the box vertically in the panel. CInt rounds the half-pixel case to even, so
            ' a gap of 3 pixels gives (3)/2 = 1.5, which rounds to 2.
            .Location = New Size(2, CInt((m_Pnl.Height - .Height) / 2))
            ' No mask while the box only displays formatted text. The digit mask from RegionMask
            ' is applied when the box is entered.
            .Mask = ""
            ' Always "" at this point because the box has no text yet, which is how the control
            ' starts in its empty state.
            .Text = ShowDate(False)
            ' Back reference the text box uses to read MinDate/MaxDate, write Value and call
            ' ShowDate on this picker.
            .m_DTP = Me
            .TabIndex = Me.TabIndex
        End With
        m_Pnl.Controls.Add(m_MTB)
        ' The picker itself is taken out of the tab order so Tab lands in the text box. The
        ' shadowing TabStop property below reads and writes the text box's flag instead of this
        ' one.
        MyBase.TabStop = False
        ' The native check box stays off, and the read-only ShowCheckBox shadow below keeps it
        ' from being turned on through this type. Checked is still used internally as an "empty"
        ' marker by the Text and Value setters.
        MyBase.ShowCheckBox = False
    End Sub 'New

#End Region

#Region "DateTimePickerMaskedTextBox Properties"

    ''' <summary>
    ''' Pass-through to the text box's Modified flag. OnValidated and OnCloseUp set it, and the
    ''' Value setter clears it only when the text box is not in the middle of an edit.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Modified() As Boolean
        Get
            Return m_MTB.Modified
        End Get
        Set(ByVal value As Boolean)
            m_MTB.Modified = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Get/Set mask to use
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"),
    Description("Gets/Sets input mask to use. If blank will build mask from regional settings")>
    Public Property Mask() As String
        Get
            ' Returns UseMask, so with no explicit mask this reports the current culture's short
            ' date pattern. Setting "" restores that fallback. The new mask reaches UserEntry and
            ' the edit mask only when RegionMask next runs on entry or Enter.
            Return m_MTB.UseMask
        End Get
        Set(ByVal value As String)
            m_MTB.m_Mask = value
        End Set
    End Property

    ''' <summary>
    ''' When False, assigning an empty value fills in a date, beeps and drops the calendar down
    ''' instead of leaving the box blank.
    ''' </summary>
    Private m_AllowNull As Boolean = True ' by default we allow NULL values
    ''' <summary>
    ''' Set to True by the text box whenever it beeps and reopens the calendar after correcting or
    ''' rejecting typed input.
    ''' </summary>
    Private m_CodeModified As Boolean = False

    ''' <summary>
    ''' Gets/Sets whether or not blank values will be allowed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"),
    Description("Gets/Sets whether or not blank values will be allowed.")>
    Public Property AllowNull() As Boolean
        Get
            Return m_AllowNull
        End Get
        Set(ByVal value As Boolean)
            m_AllowNull = value
            ' Checked is true here only when the last Text or Value assignment was empty. So
            ' switching nulls off while the box is blank fills in today's date, kept within the
            ' MinDate..MaxDate range.
            If Not m_AllowNull And Me.Checked Then
                Dim td = Today
                ' Keeps the filled-in date inside the range. For example, with MaxDate in an
                ' earlier year than today, MaxDate is used.
                If td < MinDate Then
                    td = MinDate
                ElseIf td > MaxDate Then
                    td = MaxDate
                End If
                Me.Value = td
                ' Widens every run of M and d to two letters so the value is zero-padded, e.g.
                ' "M/d/yyyy" becomes "MM/dd/yyyy". The Text setter passes this string only to the
                ' base control; the text box itself gets ShowDate(True) output.
                Me.Text = Me.Value.ToString(Regex.Replace(Regex.Replace(Me.Mask, "M+", "MM"), "d+", "dd"))
                ' Clears the empty marker now that a date is present.
                Me.Checked = False
            End If
        End Set
    End Property

    '
    ''' <summary>
    ''' Gets/Sets highest 2 digit year Century.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"),
     Description("Gets/Sets the highest 2 digit year Century.")>
    Public Property High2DigitCentury As Int32
        Get
            ' Always a multiple of 100 between 100 and 9900 once set through the property.
            Return m_High2DigitCentury
        End Get
        Set(value As Int32)
            ' Out-of-range centuries are pinned to the ends of the range: 50 becomes 100 and 12000
            ' becomes 9900.
            If value < 100 Then ' 00 for lowest year
                m_High2DigitCentury = 100
            ElseIf value > 9900 Then ' 99 for highest year
                m_High2DigitCentury = 9900
            Else
                ' Rounds to the nearest hundred with CInt's round-half-to-even: 2049 gives 2000,
                ' 2150 gives 2200, and 2050 gives 20.5, which rounds to 20, giving 2000.
                m_High2DigitCentury = CInt(value / 100) * 100
            End If
            ' The parsing code reads its own copies, so the value is pushed into the text box,
            ' whose setter forwards it to UserEntry.
            m_MTB.mtbHigh2DigitCentury = m_High2DigitCentury
        End Set
    End Property
    ''' <summary>
    ''' With the default High2DigitYear of 30, two-digit years 00-30 become 2000-2030 and 31-99
    ''' become 1931-1999 in every parser of this file.
    ''' </summary>
    Friend m_High2DigitCentury As Int32 = 2000

    ''' <summary>
    ''' Gets/Sets highest 2 digit Year within the Century of the highest 2 digit year.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"),
     Description("Gets/Sets the highest 2 digit Year within the highest Century.")>
    Public Property High2DigitYear As Int32
        Get
            Return m_High2DigitYear
        End Get
        Set(value As Int32)
            ' Clamps to the two-digit range: -5 becomes 0 and 150 becomes 99.
            If value < 0 Then ' 00 for lowest year
                m_High2DigitYear = 0
            ElseIf value > 99 Then ' 99 for highest year
                m_High2DigitYear = 99
            Else
                m_High2DigitYear = value
            End If
            ' Forwarded the same way as the century, through the text box to UserEntry.
            m_MTB.mtbHigh2DigitYear = m_High2DigitYear
        End Set
    End Property
    ''' <summary>
    ''' Highest two-digit year that still maps into High2DigitCentury; higher two-digit years map
    ''' into the century before it.
    ''' </summary>
    Friend m_High2DigitYear As Int32 = 30

    ''' <summary>
    '''     Size changed event
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub adjustSizes()
        ' Re-measures how much of the native picker to cover after the format or size changes.
        ' Invalidate followed by Update forces the repaint to happen immediately rather than on
        ' the next idle paint.
        Dim tpCover = getCoverSize()
        m_Pnl.Width = tpCover
        Invalidate()
        Update()
    End Sub

#Region "dealing with the dropdown options checkbox"

    ''' <summary>
    ''' Audible signal used whenever input is corrected or rejected.
    ''' </summary>
    Private Sub Ping()
        System.Media.SystemSounds.Beep.Play()
    End Sub

    ''' <summary>
    ''' Matches the MyDelegate signature so the Value setter can queue it with BeginInvoke. It
    ''' focuses the picker and sends Alt+Down, which drops the calendar down so the user can pick a
    ''' date.
    ''' </summary>
    Friend Sub DelegateMethod(myControl As Label, myCaption As String)
        Me.Select()
        SendKeys.Send("%{DOWN}")
    End Sub

    ''' <summary>
    ''' Formats the base Value by the picker's Format: "D" for Long, "d" for Short, "t" for Time, or
    ''' CustomFormat. Unless Force is set, an empty text box yields "" so refreshes from Format,
    ''' CustomFormat or OnTextChanged keep a blank control blank.
    ''' </summary>
    Private Function ShowDate(Optional ByVal Force As Boolean = False) As String
        If m_MTB.TextLength > 0 Or Force Then
            Dim dt = MyBase.Value
            Select Case Format
                Case DateTimePickerFormat.Long
                    Return dt.ToString("D")
                Case DateTimePickerFormat.Short
                    Return dt.ToString("d")
                Case DateTimePickerFormat.Time
                    Return dt.ToString("t")
                Case DateTimePickerFormat.Custom
                    Return dt.ToString(CustomFormat)
                ' Any other Format value falls out of the Select and returns "".
                Case Else
            End Select
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Renders the picker to a bitmap and scans for the first pixel that is not opaque white, going
    ''' column by column from the right edge leftwards and bottom to top within each column. A pure
    ''' black pixel gives Width - 23 and any other colour gives Width - 40, so a 120-pixel picker
    ''' yields 97 or 80.
    ''' </summary>
    Private Function getCoverSize() As Integer
        ' GDI_Canvas is created alongside the bitmap; the pixel data itself comes from
        ' DrawToBitmap into b.
        Using GDI_Canvas As Graphics = CreateGraphics(), b As New Bitmap(Width, Height)
            DrawToBitmap(b, New Rectangle(0, 0, Width, Height))
            ' Starts two columns in from the right edge and skips the top two rows and the bottom
            ' row, so border pixels there are never tested.
            For I As Integer = b.Width - 3 To 0 Step -1
                For j As Integer = b.Height - 2 To 2 Step -1
                    Dim CurrentPixel As Color = b.GetPixel(I, j)
                    ' All four channels are compared, so a white pixel with partial alpha also
                    ' counts as a hit.
                    If (CurrentPixel.A <> Color.White.A) _
                         Or (CurrentPixel.R <> Color.White.R) _
                         Or (CurrentPixel.G <> Color.White.G) _
                         Or (CurrentPixel.B <> Color.White.B) Then
                        ' Only the rightmost column holding a hit decides the result, because the
                        ' function returns on the first non-white pixel found.
                        If CurrentPixel.R = 0 And _
                           CurrentPixel.G = 0 And _
                           CurrentPixel.B = 0 Then
                            Return Width - 18 - 5
                        Else
                            Return Width - 35 - 5
                        End If
                    End If
                Next
            Next
        End Using
        ' Reached only when the whole scanned area is opaque white, which shrinks the panel to 1
        ' pixel wide.
        Return 1
    End Function
#End Region

#Region "Used Overrides"

    ''' <summary>
    ''' indicates whether a check box is displayed next to the Date in the drop down calender
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads ReadOnly Property ShowCheckBox() As Boolean
        Get
            ' Read-only shadow of the base property, so code holding this type cannot switch the
            ' native check box on.
            Return MyBase.ShowCheckBox
        End Get
    End Property

    ''' <summary>
    ''' gets or sets the current text
    ''' </summary>
    Public Overloads Property [Text]() As String
        Get
            ' Returns whatever the text box shows: "" when empty, masked digits while editing, or
            ' the Format-style string otherwise.
            Return m_MTB.Text
        End Get
        Set(ByVal Value As String)
            ' The base text is set first; the text box is then rewritten from the base Value
            ' rather than from the string passed in.
            MyBase.Text = Value
            ' Checked marks the empty state here and in the Value setter, and AllowNull reads it
            ' back.
            Checked = (Value.Length = 0)
            If Value.Length = 0 Then
                ' The mask is cleared in both branches before writing, because a Format-style
                ' string such as a long date does not fit the digit mask.
                m_MTB.Mask = ""
                m_MTB.Text = ""
            Else
                m_MTB.Mask = ""
                ' Shows the base Value in Format style, not the string that was assigned.
                m_MTB.Text = ShowDate(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the min date
    ''' </summary>
    Public Overloads Property MinDate() As Date
        Get
            ' Same as the base value; the setter below also pulls the current date into range.
            Return MyBase.MinDate
        End Get
        Set(ByVal Value As Date)
            MyBase.MinDate = Value
            ' Goes through Me.Value rather than MyBase.Value so the text box text is rewritten to
            ' the new minimum as well.
            If MyBase.Value < MyBase.MinDate Then Me.Value = MyBase.MinDate
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the max date
    ''' </summary>
    Public Overloads Property MaxDate() As Date
        Get
            Return MyBase.MaxDate
        End Get
        Set(ByVal Value As Date)
            MyBase.MaxDate = Value
            ' Same as MinDate: a current date above the new maximum is lowered to it through
            ' Me.Value so the text box follows.
            If MyBase.Value > MyBase.MaxDate Then Me.Value = MyBase.MaxDate
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the font for the text
    ''' </summary>
    Public Overrides Property Font() As Font
        Get
            ' The base font is the one reported; the setter also copies it to the text box.
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
            m_MTB.Font = Value
            ' Grows the panel by 60 divided by the point size. At 8.25 pt that adds about 7.27, so
            ' a 20-pixel client height gives CInt(27.27) = 27.
            m_Pnl.Height = CInt(ClientRectangle.Height + 60.0F / MyBase.Font.SizeInPoints)
            ' Keeps the text box 2 pixels narrower than the panel and as tall as it, matching the
            ' constructor's sizing.
            m_MTB.Size = New Size(m_Pnl.Width - 2, m_Pnl.Height - 0)
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the value odf the TabStop property of the m_MTB
    ''' </summary>
    Public Overloads Property TabStop() As Boolean
        Get
            ' Tab order is governed by the text box, since the constructor took the picker itself
            ' out of it.
            Return m_MTB.TabStop
        End Get
        Set(ByVal Value As Boolean)
            m_MTB.TabStop = Value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the date value
    ''' </summary>
    Public Overloads Property Value() As Date
        Get
            ' Date.MinValue is this control's empty value. A blank text box reports it even though
            ' the base control still holds a real date.
            If m_MTB.TextLength = 0 Then
                Return Date.MinValue
            ElseIf DesignMode Then
                ' Design mode and run time both return the base value; the branch keeps them
                ' separate without changing the result.
                Return MyBase.Value
            Else
                Return MyBase.Value
            End If
        End Get
        Set(ByVal Value As Date)
            ' Assigning Date.MinValue marks the control empty, unless nulls are disallowed, in
            ' which case the next line clears the marker again.
            Checked = (Value = Date.MinValue)
            If Not m_AllowNull Then Checked = False

            ' The base control cannot hold Date.MinValue, so it is given today's date, or the
            ' nearer range limit when today lies outside MinDate..MaxDate. That way the calendar
            ' opens on a sensible date.
            If Value = Date.MinValue Then
                If MyBase.MinDate <= Today And MyBase.MaxDate >= Today Then
                    MyBase.Value = Today
                ElseIf MyBase.MaxDate < Today Then
                    MyBase.Value = Me.MaxDate
                Else
                    MyBase.Value = Me.MinDate
                End If
                m_MTB.Mask = ""
                ' With nulls disallowed an empty assignment shows the fallback date, beeps and
                ' reopens the calendar; otherwise the box is simply blanked.
                If Not m_AllowNull Then
                    m_MTB.Text = ShowDate(True)
                    Ping()
                    ' BeginInvoke defers DelegateMethod until the current event has returned. New
                    ' Object(1) {} is a two-element array of Nothing, one per parameter of
                    ' MyDelegate.
                    Me.BeginInvoke(New MyDelegate(AddressOf DelegateMethod), New Object(1) {})
                Else
                    m_MTB.Text = ""
                End If
            Else
                ' >= Mtb Mindate and <= Mtb maxdate
                If (MyBase.MinDate <= Value) And (MyBase.MaxDate >= Value) Then
                    MyBase.Value = Value
                ElseIf MyBase.MaxDate < Value Then
                    MyBase.Value = Me.MaxDate
                Else
                    MyBase.Value = Me.MinDate
                End If
                m_MTB.Mask = ""
                ' Clears the mask, then writes the value in Format style, so the edit mask has to
                ' be reapplied by whichever caller needs it (OnEnter, OnEnterKey).
                m_MTB.Text = ShowDate(True)
            End If
            ' Modified is reset only when the box is idle (Validated) or was never entered
            ' (Undefined). During OnValidated the marker is still Validating, so the Value write
            ' there does not undo the Modified flag it sets right after. 0 converts to False.
            If m_MTB.m_LastEvent = DateTimePickerMaskedTextBox.LastEvents.Validated Or m_MTB.m_LastEvent = DateTimePickerMaskedTextBox.LastEvents.Undefined Then Me.m_MTB.Modified = 0
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the tab index of the DateTimePicker
    ''' </summary>
    Public Overloads Property TabIndex() As Integer
        Get
            ' The base tab index is the one reported; the text box always stays first inside its
            ' panel.
            Return MyBase.TabIndex
        End Get
        Set(ByVal Value As Integer)
            ' Index 0 makes the text box the first stop within the panel; the requested value goes
            ' to the picker.
            m_MTB.TabIndex = 0
            MyBase.TabIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the display format for the date shown in the m_MTB when the DateTimePicker is in Long, Short or Time mode.
    ''' </summary>
    Public Overloads Property Format() As DateTimePickerFormat
        Get
            ' Reads the base format; the setter also refreshes the text and the cover width.
            Return MyBase.Format
        End Get
        Set(ByVal ValueF As DateTimePickerFormat)
            MyBase.Format = ValueF
            ' ShowDate without Force leaves an empty box empty and reformats a filled one in the
            ' new style.
            m_MTB.Text = ShowDate()
            ' A different format changes how wide the native text is drawn, so the panel is
            ' re-measured.
            adjustSizes()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the display format for the date shown in the m_MTB when the DateTimePicker is in Custom mode.
    ''' </summary>
    Public Overloads Property CustomFormat() As String
        Get
            ' Reads the base custom format; the setter refreshes the text box.
            Return MyBase.CustomFormat
        End Get
        Set(ByVal Value As String)
            MyBase.CustomFormat = Value
            ' Only takes visible effect when Format is Custom, because ShowDate uses CustomFormat
            ' only in that case.
            m_MTB.Text = ShowDate()
        End Set
    End Property

    ''' <summary>
    ''' Re-measures the panel before other SizeChanged handlers run.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal eA As EventArgs)
        adjustSizes()
        MyBase.OnSizeChanged(eA)
    End Sub

    ''' <summary>
    ''' While the calendar is open, base text changes from browsing dates are neither mirrored into
    ''' the text box nor raised as TextChanged; OnCloseUp copies the final choice instead.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal eA As EventArgs)
        If Not m_bInCal Then
            ' ShowDate without Force keeps a blank box blank when the base text changes.
            m_MTB.Text = ShowDate()
            MyBase.OnTextChanged(eA)
        End If
    End Sub

    ''' <summary>
    ''' After the calendar closes without Escape, the chosen date is copied into the text box,
    ''' Modified is set and focus returns to the box for further typing.
    ''' </summary>
    Protected Overrides Sub OnCloseUp(ByVal eventargs As EventArgs)
        If Not m_bCalAbort Then
            ' Marks the text as written by the picker. The text box's parameterless DelegateMethod
            ' reads this marker to put the caret at the start instead of selecting everything.
            m_MTB.m_LastEvent = DateTimePickerMaskedTextBox.LastEvents.ParentPopulate
            m_MTB.Mask = ""
            m_MTB.Text = ShowDate(True)
            m_MTB.Modified = True
            m_MTB.Focus()
        End If
        ' Cleared whether or not the choice was kept, so OnTextChanged resumes mirroring.
        m_bInCal = False
        MyBase.OnCloseUp(eventargs)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Records whether the most recent key in the picker was Escape; Keys.Escape is 27, the Esc
        ' character code. The flag is read when the calendar closes.
        m_bCalAbort = e.KeyChar = Convert.ToChar(Keys.Escape)
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnDropDown(ByVal eventargs As EventArgs)
        ' Opens the calendar session: OnTextChanged stops mirroring and any earlier Escape is
        ' forgotten.
        m_bInCal = True
        m_bCalAbort = False
        MyBase.OnDropDown(eventargs)
    End Sub

#End Region

    ''' <summary>
    '''     This is a class that keeps the user input strings
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class UserEntry

        ''' <summary>
        ''' the displayed mask in order of Period Parts of Year/Month/Day
        ''' </summary>
        ''' <remarks></remarks>
        Private m_uePM As String = ""

        ''' <summary>
        ''' the displayed mask in order of Position of Parts in the Displayed Mask Y,M,D
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ueFPM As String = ""

        ''' <summary>
        ''' Set only by UpdateMask, holding the mask after weekday and month names have been
        ''' stripped or shortened. ReturnPartNos reads character positions of the parts from it.
        ''' </summary>
        Private m_ueMask As String = ""

        ''' <summary>
        ''' Normalises the display mask the same way as UpdateMask and derives the parse order and
        ''' separator from it. Unlike UpdateMask it leaves m_ueMask untouched.
        ''' </summary>
        Public Sub New(ByVal Mask As String)
            Dim MaskOrig As String = Mask
            ' Case-sensitive search for lower-case d. More than four characters between the first
            ' and last d means the pattern has both a weekday name and a day number, e.g. "dddd,
            ' MMMM dd, yyyy" spans positions 1 to 14. In that case the names are removed outright.
            If InStr(MaskOrig, "d") > 0 And InStrRev(MaskOrig, "d") > 0 Then
                If InStrRev(MaskOrig, "d") - InStr(MaskOrig, "d") > 4 Then
                    MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "", RegexOptions.IgnoreCase)
                    MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "", RegexOptions.None)
                Else
                    ' A span of four or less means at most one day token, so a weekday or month
                    ' name is shortened to a two-digit field instead: "ddd" becomes "dd" and "MMM"
                    ' becomes "MM".
                    MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                    MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
                End If
            Else
                ' Patterns without a lower-case d get the same shortening as the short-span case.
                MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
            End If
            If MaskOrig <> Mask Then
                Mask = MaskOrig
            End If
            ' As in UpdateMask, dd becomes d and yy, yyy or yyyy become y before tokens are
            ' collapsed to one letter, so that "MM/dd/yyyy" keeps a separator. Only a run of two
            ' or more letters followed by another character is collapsed, and the character after
            ' it is consumed as well. m_ueFPM, with all non-letters removed, is what the parsing
            ' uses.
            Mask = Regex.Replace(Mask, "\bdd\b", "d", RegexOptions.IgnoreCase)
            ' All year widths collapse to a single y so the part-order string has exactly one
            ' letter per part.
            Mask = Regex.Replace(Mask, "\byyyy\b|\byyy\b|\byy\b", "y", RegexOptions.IgnoreCase)
            ' Worked example: "MM/dd/yyyy" reaches here as "MM/d/y", lower-cased to "mm/d/y". Only
            ' "mm/" matches and is replaced by "m", giving "md/y". "dd.MM.yyyy" gives "d.my" the
            ' same way.
            m_uePM = Regex.Replace(Mask.ToLower, "\w+(?=\w)(.).", "$1")
            ' Drops non-word characters to leave one letter per part in display order, e.g. "mdy"
            ' or "dmy". Part lookups use this string.
            m_ueFPM = Regex.Replace(m_uePM, "\W", "")
            ' The first character of m_uePM that is not m, d or y becomes the separator, e.g. "/"
            ' from "md/y". If there is none, the match is empty and Chars(0) throws.
            m_ueDateSeperator = Regex.Match(m_uePM, "[^mdy]").Value.Chars(0)
        End Sub

        ''' <summary>
        ''' Normalises NewMask as the constructor does, then refreshes the part order and separator
        ''' and keeps the name-free mask for ReturnPartNos. Returns the part-order string, which
        ''' RegionMask stores in m_fpm.
        ''' </summary>
        Friend Function UpdateMask(ByVal NewMask As String) As String
            Dim MaskOrig As String = NewMask
            If InStr(MaskOrig, "d") > 0 And InStrRev(MaskOrig, "d") > 0 Then
                ' Same weekday-and-day test as the constructor: a d span over four characters
                ' removes names, otherwise they are shortened to two-letter fields.
                If InStrRev(MaskOrig, "d") - InStr(MaskOrig, "d") > 4 Then
                    MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "", RegexOptions.IgnoreCase)
                    MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "", RegexOptions.None)
                Else
                    MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                    MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
                End If
            Else
                MaskOrig = Regex.Replace(MaskOrig, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                MaskOrig = Regex.Replace(MaskOrig, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
            End If

            If MaskOrig <> NewMask Then
                ' NewMask keeps its two-letter day and month and full year width, so m_ueMask
                ' still reflects the display widths.
                NewMask = MaskOrig
            End If

            ' These single-letter reductions apply only to the copy used for the part order;
            ' m_ueMask keeps the wider tokens.
            MaskOrig = Regex.Replace(MaskOrig, "\bdd\b", "d", RegexOptions.IgnoreCase) ' Backwards compatibility
            MaskOrig = Regex.Replace(MaskOrig, "\bMMM\b", "M", RegexOptions.None) ' Backwards compatibility
            ' in full year MaskOrig... convert
            MaskOrig = Regex.Replace(MaskOrig, "\byyyy\b|\byyy\b|\byy\b", "y", RegexOptions.IgnoreCase) ' Backwards Compatibility
            ' Same collapse as in the constructor: "MM/d/y" gives "md/y", whose letters give the
            ' order "mdy".
            m_uePM = Regex.Replace(MaskOrig.ToLower, "\w+(?=\w)(.).", "$1")
            m_ueFPM = Regex.Replace(m_uePM, "\W", "")
            m_ueDateSeperator = Regex.Match(m_uePM, "[^mdy]").Value.Chars(0)
            ' Stored after normalisation, so ReturnPartNos measures positions in the pattern the
            ' edit mask is built from.
            m_ueMask = NewMask
            Return m_ueFPM
        End Function

        ''' <summary>
        ''' Returns the month run of Value, untrimmed, found by its position in the part order.
        ''' </summary>
        Friend Function Month(ByRef Value As String) As String
            Return ReturnPart(Value, "m"c)
        End Function

        ''' <summary>
        ''' The parameterless accessors read m_ueText, which is not refreshed automatically;
        ''' OnKeyDown copies Text into it before using them.
        ''' </summary>
        Friend Function Month() As String
            Return Month(m_ueText)
        End Function

        ''' <summary>
        ''' Returns the day run of Value, untrimmed.
        ''' </summary>
        Friend Function Day(ByRef Value As String) As String
            Return ReturnPart(Value, "d"c)
        End Function

        Friend Function Day() As String
            Return Day(m_ueText)
        End Function

        ''' <summary>
        ''' Returns the year run of Value, untrimmed.
        ''' </summary>
        Friend Function Year(ByRef Value As String) As String
            Return ReturnPart(Value, "y"c)
        End Function

        Friend Function Year() As String
            Return Year(m_ueText)

        End Function

        ''' <summary>
        ''' Classifies position i of m_ueText; see the overload below.
        ''' </summary>
        Friend Function GetLocType(ByRef i As Integer) As Char
            Return GetLocType(m_ueText, i)
        End Function

        ''' <summary>
        ''' Returns the separator for the first or last separator position in Value, otherwise the
        ''' letter of the part that position belongs to. For "03/15/2024" with order "mdy", position
        ''' 0 gives m, 3 gives d, 7 gives y and 2 gives "/".
        ''' </summary>
        Friend Function GetLocType(ByRef Value As String, ByRef i As Integer) As Char
            Dim d As Integer
            Dim dr As Integer
            ' Zero-based indexes of the first and last separator. With no separator both become
            ' -1, so every position from 0 on is classed as the third part.
            d = InStr(Value, m_ueDateSeperator) - 1
            dr = InStrRev(Value, m_ueDateSeperator) - 1
            ' Only the outermost two separators are recognised; a pattern with more separators
            ' would have its middle ones classed as part characters.
            If i = d Or i = dr Then Return m_ueDateSeperator
            If i < d Then Return m_ueFPM.Chars(0)
            If i < dr Then Return m_ueFPM.Chars(1)
            Return m_ueFPM.Chars(2)
        End Function

        ''' <summary>
        ''' True only when GetDate produces a date; blank month or day, non-numeric text and
        ''' impossible dates all give False.
        ''' </summary>
        Friend Function Validate(ByRef value As String) As Boolean
            If IsNothing(GetDate(value)) Then Return False
            Return True
        End Function

        Friend Function Validate() As Boolean
            Return Validate(m_ueText)
        End Function

        ''' <summary>
        ''' Splits Value into runs of non-separator characters and returns the run whose index
        ''' matches the part's place in the order. For "03/15/2024" with "mdy", y is third and
        ''' yields "2024".
        ''' </summary>
        Private Function ReturnPart(ByRef Value As String, ByVal p As Char) As String
            ' Runs must be non-empty, so adjacent separators merge and later parts shift left.
            ' Reading the day of "03//2024" gives "2024".
            Dim patternA As String = "([^" + m_ueDateSeperator + "])+"
            Dim re As New Regex(patternA)
            Dim m As Match = re.Match(Value)
            Dim Location As Integer = InStr(m_ueFPM, p) - 1
            ' Advances once per preceding part. A part letter missing from the order gives
            ' Location -1, so the first run is returned.
            For i As Integer = 1 To Location
                m = m.NextMatch
            Next
            ' Spaces inside the run are kept; callers Trim and test for embedded spaces. A run
            ' that does not exist yields "".
            Return m.Value
        End Function

        ''' <summary>
        ''' Returns {place of the part in the order, first index, last index} of that part in the
        ''' display mask. OnKeyDown, the arrow stepping and mouse selection use these fixed
        ''' positions instead of the separators.
        ''' </summary>
        Friend Function ReturnPartNos(p As Char) As Integer()
            Dim FormattedMask As String = m_ueMask
            ' Single-letter tokens are widened so positions match the zero-padded text the box
            ' shows. For "M/d/yyyy" the positions become those of "MM/dd/yyyy".
            FormattedMask = Regex.Replace(FormattedMask, "\bdd\b", "dd", RegexOptions.IgnoreCase)
            FormattedMask = Regex.Replace(FormattedMask, "\bd\b", "dd", RegexOptions.IgnoreCase)
            FormattedMask = Regex.Replace(FormattedMask, "\bM\b", "MM", RegexOptions.None)
            FormattedMask = Regex.Replace(FormattedMask, "\by\b", "yy", RegexOptions.IgnoreCase)
            ' Five or more y letters are capped at five, matching the "00000" the edit mask uses
            ' for them.
            FormattedMask = Regex.Replace(FormattedMask, "\byyyyy+\b", "yyyyy", RegexOptions.IgnoreCase)
            Dim ReturnValue(2) As Integer
            ' The part order is stored in lower case, so the month is looked up as m.
            If p = "M" Then p = "m"
            Dim Location As Integer = InStr(m_ueFPM, p) - 1
            ' Simply sets element 0 to the part's index in the order, or 0 when the letter is
            ' absent.
            For i As Integer = 1 To Location
                ReturnValue(0) += 1
            Next
            ' Switched back to upper-case M because the mask search is case-sensitive and a
            ' lower-case m in a pattern means minutes.
            If p = "m" Then p = "M"
            ' Part Locations.. first and last
            ReturnValue(1) = InStr(FormattedMask, p) - 1
            ReturnValue(2) = InStrRev(FormattedMask, p) - 1

            Return ReturnValue
        End Function

        ''' <summary>
        ''' Builds a Date from the three parts of value or returns Nothing. A blank year means the
        ''' current year, and a year under 100 is mapped by the century settings. Any parse or range
        ''' failure, such as 31 April or month 13, is caught and turns into Nothing.
        ''' </summary>
        Friend Function GetDate(ByRef value As String) As Object ' Date or Nothing
            Dim tY As String
            Dim tM As String
            Dim tD As String
            Dim vD As Date ' the resultant date

            tY = Trim(Year(value))
            tM = Trim(Month(value))
            tD = Trim(Day(value))

            Try
                ' A year with an embedded space is still partly typed, so no date is produced.
                If tY.Contains(" ") Then
                    Return Nothing
                Else
                    If tY.Length = 0 Then
                        ' The current year is stored as text so the later CInt treats every branch
                        ' alike.
                        tY = Today.Year
                    ElseIf Int32.Parse(tY) < 100 Then
                        ' Example with century 2000 and high year 30: "45" gives 45 + 2000 - 100 =
                        ' 1945, while "30" gives 2030 and "07" gives 2007.
                        If Int32.Parse(tY) > m_ueHigh2DigitYear Then
                            tY = (Int32.Parse(tY) + m_ueHigh2DigitCentury - 100).ToString
                        Else
                            tY = (Int32.Parse(tY) + m_ueHigh2DigitCentury).ToString
                        End If
                    End If
                End If
                ' Month and day have no default here, unlike the year; either one blank means no
                ' date.
                If tM.Length = 0 Then
                    Return Nothing
                End If
                If tD.Length = 0 Then
                    Return Nothing
                End If
                ' The Date constructor rejects impossible combinations such as (2023, 2, 29); its
                ' exception is caught below and Nothing is returned.
                vD = New Date(CInt(tY), CInt(tM), CInt(tD))
                Return vD
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Kept equal to the text box's copy by its mtbHigh2DigitCentury setter.
        ''' </summary>
        Public Property m_ueHigh2DigitCentury As Int32 = 2000
        ''' <summary>
        ''' Kept equal to the text box's copy by its mtbHigh2DigitYear setter.
        ''' </summary>
        Public Property m_ueHigh2DigitYear As Int32 = 30
        ''' <summary>
        ''' Set from the mask by the constructor and by UpdateMask; every split and position test
        ''' compares against it.
        ''' </summary>
        Public m_ueDateSeperator As Char = Nothing

        ''' <summary>
        ''' Source text for the parameterless Day, Month, Year, Validate and GetLocType. Callers
        ''' must copy the current text into it before using them.
        ''' </summary>
        Friend m_ueText As String = ""

    End Class

    ''' <summary>
    '''     A Masked edit box used when the dtp is in Date mode (same as normal but implements dtp stuff)
    ''' </summary>
    Public Class DateTimePickerMaskedTextBox
        Inherits MaskedTextBox

        ''' <summary>
        ''' Windows paste message number; WndProc intercepts it so pasted text is checked as a date.
        ''' </summary>
        Private Const WM_PASTE As Integer = &H302

        ''' <summary>
        ''' Controls whether a rejected paste raises InvalidPaste; defaults to raising it.
        ''' </summary>
        Private m_SendEventOnInvalidPaste As Boolean = True

        ''' <summary>
        ''' Records the last focus or validation step. The picker's Value setter, OnEnter,
        ''' OnLostFocus and DelegateMethod branch on it.
        ''' </summary>
        Friend Enum LastEvents
            Undefined = -1 ' Used at initialization
            Enter = 1
            GotFocus = 2
            Leave = 3
            Validating = 4
            Validated = 5
            LostFocus = 6
            ''' <summary>
            ''' Set by the picker's OnCloseUp when it writes the calendar choice into the box.
            ''' </summary>
            ParentPopulate = 0
        End Enum

        ''' <summary>
        ''' Assigned by the picker's constructor right after creation. Most handlers dereference it,
        ''' so the box must belong to a MyDateTimePicker before it receives input.
        ''' </summary>
        Protected Friend m_DTP As MyDateTimePicker
        Friend m_LastEvent As LastEvents = LastEvents.Undefined
        ''' <summary>
        ''' Day of month remembered while the year or month is stepped, so stepping from 31 January
        ''' through February (29 in 2024) into March lands on 31 again. Zero means no day is held.
        ''' Typing, deleting, stepping the day, clicking the day and entering the box reset it.
        ''' </summary>
        Private m_ScrollHoldDay As Integer = 0

        ''' <summary>
        '''     Sets the current input Mask
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public m_Mask As String = ""
        ''' <summary>
        ''' Part-order letters returned by ue.UpdateMask in RegionMask, e.g. "mdy".
        ''' </summary>
        Private m_fpm As String = "" 'the full period mask
        ''' <summary>
        ''' Built at construction from UseMask, which at that moment is the culture's short date
        ''' pattern because m_Mask is still "". RegionMask resynchronises it with any mask set
        ''' later.
        ''' </summary>
        Private ue As UserEntry = New UserEntry(Me.UseMask)

        ''' <summary>
        ''' Text captured when the box is entered, or after an Enter key needed no correction.
        ''' Escape restores it, and OnValidated compares its digits to decide whether Modified is
        ''' set.
        ''' </summary>
        Private m_sEnterDate As String = ""

        Private m_Modified As Boolean = False

        ''' <summary>
        ''' Indexed by month - 1, with February at 28; every caller adds the leap day itself through
        ''' Date.IsLeapYear.
        ''' </summary>
        Private m_iLastDayOfMonth As Integer() = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Private m_Months3Char As String() = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        Private m_MonthsAllChars As String() = {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}
        Private m_Days3Char As String() = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}

        Private m_DaysAllChars As String() = {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"}

        ''' <summary>
        ''' Copy of the picker's High2DigitCentury, kept in step through mtbHigh2DigitCentury.
        ''' </summary>
        Private m_mtbHigh2DigitCentury As Int32 = 2000
        ''' <summary>
        ''' Copy of the picker's High2DigitYear, kept in step through mtbHigh2DigitYear.
        ''' </summary>
        Private m_mtbHigh2DigitYear As Int32 = 30

        ''' <summary>
        ''' Clone of the culture's format info taken when the box is created; paste validation and
        ''' DisplayText format with it.
        ''' </summary>
        Private TypeBoxDateTimeFormat As DateTimeFormatInfo =
                                DirectCast(DateTimeFormatInfo.CurrentInfo.Clone(), DateTimeFormatInfo)

        Public Property mtbHigh2DigitCentury() As Int32
            Get
                Return m_mtbHigh2DigitCentury
            End Get
            Set(ByVal value As Int32)
                m_mtbHigh2DigitCentury = value
                ' Also pushed into UserEntry so GetDate maps two-digit years the same way as the
                ' box's own code.
                ue.m_ueHigh2DigitCentury = value
            End Set
        End Property

        Public Property mtbHigh2DigitYear() As Int32
            Get
                Return m_mtbHigh2DigitYear
            End Get
            Set(ByVal value As Int32)
                m_mtbHigh2DigitYear = value
                ' Also pushed into UserEntry, for the same reason as the century.
                ue.m_ueHigh2DigitYear = value
            End Set
        End Property

        ''' <summary>
        '''     The Mask to be used by the MTB
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UseMask() As String
            Get
                ' An explicit mask wins; otherwise the current culture's short date pattern is
                ' used.
                If m_Mask.Length = 0 Then Return DateTimeFormatInfo.CurrentInfo.ShortDatePattern Else Return m_Mask
            End Get
            Set(ByVal value As String)
                m_Mask = value
            End Set
        End Property

        ''' <summary>
        ''' Turns the date pattern into a MaskedTextBox mask. Names are stripped or shortened, the
        ''' result is stored back into m_Mask and UserEntry is resynchronised; then each token
        ''' becomes digit placeholders, 0 required and 9 optional. "MM/dd/yyyy" becomes "00/00/0000"
        ''' and "M/d/yyyy" becomes "90/90/0000".
        ''' </summary>
        Private Function RegionMask() As String
            Dim FormatMask As String
            If m_Mask.Length = 0 Then
                FormatMask = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            Else
                FormatMask = m_Mask
            End If

            If InStr(FormatMask, "d") > 0 And InStrRev(FormatMask, "d") > 0 Then
                ' Same weekday-and-day test as UserEntry: a d span over four characters removes
                ' names, otherwise they are shortened to two-digit fields.
                If InStrRev(FormatMask, "d") - InStr(FormatMask, "d") > 4 Then
                    FormatMask = Regex.Replace(FormatMask, "\bdddd\b|\bddd\b", "", RegexOptions.IgnoreCase)
                    FormatMask = Regex.Replace(FormatMask, "\bMMMM\b|\bMMM\b", "", RegexOptions.None)
                Else
                    FormatMask = Regex.Replace(FormatMask, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                    FormatMask = Regex.Replace(FormatMask, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
                End If
            Else
                FormatMask = Regex.Replace(FormatMask, "\bdddd\b|\bddd\b", "dd", RegexOptions.IgnoreCase)
                FormatMask = Regex.Replace(FormatMask, "\bMMMM\b|\bMMM\b", "MM", RegexOptions.None)
            End If
            ' After this, m_Mask holds the pattern explicitly, so UseMask keeps returning it even
            ' if the culture changes later.
            If FormatMask <> m_Mask Then m_Mask = FormatMask
            ' Runs before the letters are turned into placeholders, because UserEntry needs the
            ' lettered pattern.
            m_fpm = ue.UpdateMask(m_Mask)
            ' Two-letter day and month become two required digits, while single letters become
            ' "90" so a leading digit is optional.
            FormatMask = Regex.Replace(FormatMask, "\bdd\b", "00", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\bd\b", "90", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\bMM\b", "00", RegexOptions.None)
            FormatMask = Regex.Replace(FormatMask, "\bM\b", "90", RegexOptions.None)
            ' Year widths map to placeholders: y and yy give two digits, yyy and yyyy give four,
            ' and five or more give five.
            FormatMask = Regex.Replace(FormatMask, "\by\b", "00", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\byy\b", "00", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\byyy\b", "0000", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\byyyy\b", "0000", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\byyyyy+\b", "00000", RegexOptions.IgnoreCase)
            ' time part parts
            FormatMask = Regex.Replace(FormatMask, "\bH+\b", "00", RegexOptions.IgnoreCase)
            FormatMask = Regex.Replace(FormatMask, "\bm+\b", "00", RegexOptions.None)
            FormatMask = Regex.Replace(FormatMask, "\bs+\b", "00", RegexOptions.IgnoreCase)
            Return FormatMask
        End Function

#Region "Date helper"

        ''' <summary>
        ''' True when the text holds no digits at all, e.g. the bare separators "  /  /" of an empty
        ''' mask.
        ''' </summary>
        Private Function DateEmpty() As Boolean
            If Regex.Replace(Text, "\D", "").Length = 0 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' The Object result of GetDate converts to an empty Nullable when no date could be built.
        ''' </summary>
        Friend Function GetTextDate() As Date?
            Return ue.GetDate(Text)
        End Function

        ''' <summary>
        ''' Win32 MapVirtualKey with map type 2 translates a virtual-key code into its unshifted
        ''' character, so the top-row digit keys give '0' to '9' for the digit test in OnKeyDown.
        ''' </summary>
        Private Function KeyValueToChar(ByVal kv As Integer) As Char
            Return Chr(MapVirtualKey(kv, 2))
        End Function

        ''' <summary>
        ''' Reads each part from its fixed slot and repairs it into a date that always lies within
        ''' MinDate..MaxDate. A blank or half-typed part takes today's value, two-digit years are
        ''' mapped by century, an invalid month gives the current month, and the day is cut to the
        ''' month's length.
        ''' </summary>
        Private Function GetInputValidDate() As Date
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)
            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)
            Dim y As String = ""
            ' Three cases: the whole slot lies inside the text, the text ends inside the slot (so
            ' the tail is used), or the text ends before it (blank). With "03/15/20" and a year
            ' slot of 6 to 9, the tail "20" is read.
            If CurrentYearPart(2) + 1 <= Text.Length Then
                y = Text.Substring(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Trim
            ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                y = Text.Substring(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Trim
            End If
            If y = "" Or y.Contains(" ") Then
                y = Today.Year.ToString
            Else
                ' y is text compared with numbers, so VB converts it numerically. With century
                ' 2000 and high year 30, "20" gives 2020 and "85" gives 1985.
                If y <= m_mtbHigh2DigitYear Then
                    y = (m_mtbHigh2DigitCentury + y).ToString
                ElseIf y < 100 Then
                    y = (m_mtbHigh2DigitCentury - 100 + y).ToString
                ElseIf y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                ElseIf y > m_DTP.MaxDate.Year Then
                    y = m_DTP.MaxDate.Year.ToString
                End If
            End If
            Dim m As String = ""
            If CurrentMonthPart(2) + 1 <= Text.Length Then
                m = Text.Substring(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Trim
            ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                m = Text.Substring(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Trim
            End If
            If m = "" Or m.Contains(" ") Then
                m = Today.Month.ToString
            Else
                ' Month 0 or 13 falls back to the current month rather than failing.
                If m < 1 Then
                    m = Today.Month.ToString
                ElseIf m > 12 Then
                    m = Today.Month.ToString
                End If
            End If
            Dim d As String = ""
            If CurrentDayPart(2) + 1 <= Text.Length Then
                d = Text.Substring(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Trim
            ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                d = Text.Substring(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Trim
            End If
            If d = "" Or d.Contains(" ") Then
                d = Today.Day.ToString
            ElseIf d < 1 Then
                d = Today.Day.ToString
            End If
            ' Cuts the day to the month's length: "04/31/2024" gives 30 April. In February of a
            ' leap year the day is cut to 29.
            If d > m_iLastDayOfMonth(m - 1) Then
                If Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y)) Then
                    d = m_iLastDayOfMonth(m - 1).ToString
                Else
                    d = "29"
                End If
            End If
            ' The string parts are converted to numbers when the Date is built.
            Dim dv As Date = New Date(y, m, d)
            ' The day cut can still leave a date outside a range that starts or ends mid-month, so
            ' the whole date is clamped.
            If dv < m_DTP.MinDate Then
                dv = m_DTP.MinDate
            ElseIf dv > m_DTP.MaxDate Then
                dv = m_DTP.MaxDate
            End If
            Return dv
        End Function

        ''' <summary>
        ''' Increments the part under the caret. The caret may also sit just after a part, e.g. on
        ''' the following separator. It starts from GetInputValidDate so blank parts are filled,
        ''' rewrites the year, day and month slots, and selects the part that changed.
        ''' </summary>
        Private Sub DatePartUp()
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)
            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)
            ' Working from the repaired date means stepping a blank or invalid part first fills
            ' the whole date.
            Dim dv As Date = GetInputValidDate()
            Dim y As String = dv.Year.ToString
            Dim m As String = dv.Month.ToString
            Dim d As String = dv.Day.ToString
            ' add one to year
            If SelectionStart >= CurrentYearPart(1) And SelectionStart <= CurrentYearPart(2) + 1 Then
                ' Only the first year or month step stores the day; later steps reuse it.
                If m_ScrollHoldDay = 0 Then m_ScrollHoldDay = CInt(d)
                y = (CInt(y) + 1).ToString
                ' The year never rises past the picker's maximum year.
                If y > m_DTP.MaxDate.Year Then
                    y = m_DTP.MaxDate.Year.ToString
                End If
                ' Same three-way slot write used throughout: replace the full slot, replace the
                ' tail when the text ends inside it, or insert at the slot start when the text
                ' stops before it.
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                ' Restores the held day, then cuts it to the new month and year: 29 February 2024
                ' stepped up a year becomes 28 February 2025.
                d = m_ScrollHoldDay.ToString
                If d > m_iLastDayOfMonth(m - 1) Then
                    If Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y)) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                ' Days and months are zero-padded so they fill the two-digit slots of the mask.
                If d.Length = 1 Then
                    d = "0" & d
                End If
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                ' Leaves the year selected so repeated presses keep stepping it.
                SelectionStart = CurrentYearPart(1)
                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
            End If
            ' add one to month
            If SelectionStart >= CurrentMonthPart(1) And SelectionStart <= CurrentMonthPart(2) + 1 Then
                ' Stepping the month also remembers the day for the round trip through shorter
                ' months.
                If m_ScrollHoldDay = 0 Then m_ScrollHoldDay = CInt(d)
                ' A year below the picker's minimum year is raised to it before being written.
                If y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                End If
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                ' add one to month
                m = (CInt(m) + 1).ToString
                ' Wraps within the same year: December steps to January without changing the year.
                If m > 12 Then
                    m = "1"
                ElseIf m < 1 Then
                    m = "12"
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                ' check day
                d = m_ScrollHoldDay.ToString
                ' Example: holding 31 and moving to April gives 30, and to February 2024 gives 29.
                If d > m_iLastDayOfMonth(m - 1) Then
                    If Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y)) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                If d.Length = 1 Then d = "0" & d
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                ' Leaves the month selected for repeated stepping.
                SelectionStart = CurrentMonthPart(1)
                SelectionLength = CurrentMonthPart(2) - CurrentMonthPart(1) + 1
            End If
            ' add one to day
            If SelectionStart >= CurrentDayPart(1) And SelectionStart <= CurrentDayPart(2) + 1 Then
                ' Working on the day itself ends any held day.
                m_ScrollHoldDay = 0
                If y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                End If
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                ' Adds one day and wraps to 1 past the month's end without changing the month. In
                ' February 2024, 28 steps to 29 and 29 steps to 01; in February 2023, 28 steps to
                ' 01.
                d = (CInt(d) + 1).ToString
                If d > m_iLastDayOfMonth(m - 1) Then
                    If (Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y))) Or (m = 2 And Date.IsLeapYear(y) And Not d = "29") Then
                        d = "1"
                    End If
                ElseIf d < 1 Then
                    If (Not m = 2 Or (m = 2 And Date.IsLeapYear(y) And Not d = "29")) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                If d.Length = 1 Then
                    d = "0" & d
                End If
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                ' Leaves the day selected for repeated stepping.
                SelectionStart = CurrentDayPart(1)
                SelectionLength = CurrentDayPart(2) - CurrentDayPart(1) + 1
            End If
        End Sub

        ''' <summary>
        ''' Mirror of DatePartUp: decrements the part under the caret, holds the day across year and
        ''' month steps, and selects the changed part.
        ''' </summary>
        Private Sub DatePartDown()
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)
            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)
            Dim dv As Date = GetInputValidDate()
            Dim y As String = dv.Year.ToString
            Dim m As String = dv.Month.ToString
            Dim d As String = dv.Day.ToString
            ' subtract one to year
            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart <= CurrentYearPart(2) + 1 Then
                If m_ScrollHoldDay = 0 Then m_ScrollHoldDay = CInt(d)
                y = (CInt(y) - 1).ToString
                ' The year never drops below the picker's minimum year.
                If y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                End If
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                d = m_ScrollHoldDay.ToString
                ' Restores the held day and cuts it: 29 February 2024 stepped down a year becomes
                ' 28 February 2023.
                If d > m_iLastDayOfMonth(m - 1) Then
                    If Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y)) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                If d.Length = 1 Then
                    d = "0" & d
                End If
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                SelectionStart = CurrentYearPart(1)
                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
            End If
            ' subtract month
            If SelectionStart >= CurrentMonthPart(1) And SelectionStart <= CurrentMonthPart(2) + 1 Then
                If m_ScrollHoldDay = 0 Then m_ScrollHoldDay = CInt(d)
                If y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                End If
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                ' Wraps within the same year: January steps to December without changing the year.
                m = (CInt(m) - 1).ToString
                If m > 12 Then
                    m = "1"
                ElseIf m < 1 Then
                    m = "12"
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                ' check day
                d = m_ScrollHoldDay.ToString
                ' Example: holding 31 and moving to November gives 30.
                If d > m_iLastDayOfMonth(m - 1) Then
                    If Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y)) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                If d.Length = 1 Then d = "0" & d
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                SelectionStart = CurrentMonthPart(1)
                SelectionLength = CurrentMonthPart(2) - CurrentMonthPart(1) + 1
            End If
            ' subtract d
            If SelectionStart >= CurrentDayPart(1) And SelectionStart <= CurrentDayPart(2) + 1 Then
                ' Working on the day itself ends any held day.
                m_ScrollHoldDay = 0
                If y < m_DTP.MinDate.Year Then
                    y = m_DTP.MinDate.Year.ToString
                End If
                If CurrentYearPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), y)
                ElseIf Text.Length - CurrentYearPart(1) > 0 Then
                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), y)
                Else
                    Text = Text.Insert(CurrentYearPart(1), y)
                End If
                ' Going below 1 wraps to the month's last day: 01 March gives 31, 01 February 2024
                ' gives 29 and 01 February 2023 gives 28.
                d = (CInt(d) - 1).ToString
                If d > m_iLastDayOfMonth(m - 1) Then
                    If (Not m = 2 Or (m = 2 And Date.IsLeapYear(y) And Not d = "29")) Then
                        d = "1"
                    End If
                ElseIf d < 1 Then
                    If (Not m = 2 Or (m = 2 And Not Date.IsLeapYear(y))) Then
                        d = m_iLastDayOfMonth(m - 1).ToString
                    Else
                        d = "29"
                    End If
                End If
                If d.Length = 1 Then
                    d = "0" & d
                End If
                If CurrentDayPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), d)
                ElseIf Text.Length - CurrentDayPart(1) > 0 Then
                    Text = Text.Remove(CurrentDayPart(1), Text.Length - CurrentDayPart(1)).Insert(CurrentDayPart(1), d)
                Else
                    Text = Text.Insert(CurrentYearPart(1), d)
                End If
                If m.Length = 1 Then
                    m = "0" & m
                End If
                If CurrentMonthPart(2) + 1 <= Text.Length Then
                    Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), m)
                ElseIf Text.Length - CurrentMonthPart(1) > 0 Then
                    Text = Text.Remove(CurrentMonthPart(1), Text.Length - CurrentMonthPart(1)).Insert(CurrentMonthPart(1), m)
                Else
                    Text = Text.Insert(CurrentYearPart(1), m)
                End If
                ' Leaves the day selected for repeated stepping.
                SelectionStart = CurrentDayPart(1)
                SelectionLength = CurrentDayPart(2) - CurrentDayPart(1) + 1
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Signature of the parameterless DelegateMethod, which OnEnter and OnEnterKey queue.
        ''' </summary>
        Public Delegate Sub InvokeDelegate()
        ''' <summary>
        ''' Signature of the two-argument DelegateMethod that drops the calendar down.
        ''' </summary>
        Public Delegate Sub MyDelegate(myControl As Label, myArg2 As String)

        ''' <summary>
        ''' Commits the typed text. A first pass fills or repairs the month, day and year strings
        ''' and flags any correction. A second pass builds the date from the raw year, clamps it to
        ''' the range and writes it through the picker's Value. If anything was corrected, it beeps
        ''' and reopens the calendar.
        ''' </summary>
        Protected Sub OnEnterKey()
            m_ScrollHoldDay = 0
            Dim y As String = Trim(ue.Year(Text))
            Dim m As String = Trim(ue.Month(Text))
            Dim d As String = Trim(ue.Day(Text))
            Dim Corrected As Boolean = False
            Try
                ' present and ignore
                If y.Length = 0 And Not DateEmpty() Then
                    y = Now.Year.ToString
                ElseIf y.Contains(" ") Then
                    y = Now.Year.ToString
                    Corrected = True
                ElseIf y.Length < 4 Then
                    ' Two-digit rule again: "7" becomes 2007 and "45" becomes 1945 with the
                    ' default settings.
                    If y <= m_mtbHigh2DigitYear Then
                        y = (m_mtbHigh2DigitCentury + CInt(y)).ToString
                    ElseIf y < 100 Then
                        y = (m_mtbHigh2DigitCentury - 100 + CInt(y)).ToString
                    End If
                ElseIf y.Length = 4 Then
                    If y <= m_mtbHigh2DigitYear Then
                        y = (m_mtbHigh2DigitCentury + CInt(y)).ToString
                    ElseIf y < 100 Then
                        y = (m_mtbHigh2DigitCentury - 100 + CInt(y)).ToString
                    End If
                End If
                If m.Length = 0 Then
                    m = Now.Month.ToString
                    Corrected = True
                ElseIf m.Length > 0 Then
                    ' Month 0 is not caught by this test; the Date constructor below then throws,
                    ' and the Catch returns without committing.
                    If Int32.Parse(m) < 0 Or Int32.Parse(m) > 12 Then
                        m = Now.Month.ToString
                        Corrected = True
                    ElseIf d.Length > 0 Then
                        If Int32.Parse("0" & d) < 0 Then
                            d = Now.Day.ToString
                            Corrected = True
                        ElseIf Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                            d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            Corrected = True
                        ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                            d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            ' d holds "28" here; adding 1 converts it to a number, and the result
                            ' 29 is stored back as text.
                            If Date.IsLeapYear(Int32.Parse(y)) Then d = (d + 1)
                            Corrected = True
                        ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 28 And Not Date.IsLeapYear(Int32.Parse(y)) Then
                            d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            Corrected = True
                        End If
                    Else
                        ' A filled month with a blank day takes today's day.
                        d = Now.Day.ToString
                        Corrected = True
                    End If
                End If

                ' The year is read again from the raw text, so the cases below can tell a blank or
                ' half-typed year apart; the mapped year from the first pass is not carried over.
                y = Trim(ue.Year(Text))
                Dim dv As Date = New Date
                If y.Length = 0 And Not DateEmpty() Then
                    Dim YP As Integer() = ue.ReturnPartNos("y"c)
                    ' The year's place in the part order: 0 when it comes first, 2 when it comes
                    ' last.
                    Dim C As Integer = YP(0)
                    y = Now.Year.ToString
                    ' Uses the current year with the repaired month and day from the first pass.
                    dv = New Date(y, m, d)
                    If dv < m_DTP.MinDate Then
                        dv = m_DTP.MinDate
                        Corrected = True
                    ElseIf dv > m_DTP.MaxDate Then
                        dv = m_DTP.MaxDate
                        Corrected = True
                    End If
                    ' Written only on change, since the Value setter rewrites the box text and
                    ' clears its mask.
                    If dv <> m_DTP.Value Then m_DTP.Value = dv
                    ' After the Value write the box shows Format-style text, and the current year
                    ' is added at the side where the year part belongs.
                    If C = 0 Then
                        Text = Now.Year & LTrim(Text)
                    ElseIf C = 2 Then
                        Text = RTrim(Text) & Now.Year
                    End If
                ElseIf y.Contains(" ") Then
                    ' A year with an embedded space is replaced by the current year.
                    y = Now.Year.ToString
                    dv = New Date(y, m, d)
                    If dv < m_DTP.MinDate Then
                        dv = m_DTP.MinDate
                        Corrected = True
                    ElseIf dv > m_DTP.MaxDate Then
                        dv = m_DTP.MaxDate
                        Corrected = True
                    End If
                    If dv <> m_DTP.Value Then m_DTP.Value = dv
                Else
                    ' Short years are mapped by the two-digit rule, then the date is clamped to
                    ' the range.
                    If y.Length < 4 Then
                        If y <= m_mtbHigh2DigitYear Then
                            y = (m_mtbHigh2DigitCentury + CInt(y)).ToString
                        ElseIf y < 100 Then
                            y = (m_mtbHigh2DigitCentury - 100 + CInt(y)).ToString
                        End If

                        dv = New Date(y, m, d)
                        ' < Mtb mindate and > Mtb maxdate
                        If dv < m_DTP.MinDate Then
                            dv = m_DTP.MinDate
                            Corrected = True
                        ElseIf dv > m_DTP.MaxDate Then
                            dv = m_DTP.MaxDate
                            Corrected = True
                        End If
                        If m_DTP.Value <> dv Then m_DTP.Value = dv
                    ElseIf y.Length = 4 Then
                        If y <= m_mtbHigh2DigitYear Then
                            y = (m_mtbHigh2DigitCentury + CInt(y)).ToString
                        ElseIf y < 100 Then
                            y = (m_mtbHigh2DigitCentury - 100 + CInt(y)).ToString
                        End If

                        dv = New Date(y, m, d)
                        ' < Mtb mindate and > Mtb maxdate
                        If dv < m_DTP.MinDate Then
                            dv = m_DTP.MinDate
                            Corrected = True
                        ElseIf dv > m_DTP.MaxDate Then
                            dv = m_DTP.MaxDate
                            Corrected = True
                        End If
                        If m_DTP.Value <> dv Then m_DTP.Value = dv
                    Else
                        ' Years longer than four characters are used as typed; anything the Date
                        ' constructor refuses ends in the Catch.
                        dv = New Date(y, m, d)
                        ' < Mtb mindate and > Mtb maxdate
                        If dv < m_DTP.MinDate Then
                            dv = m_DTP.MinDate
                            Corrected = True
                        ElseIf dv > m_DTP.MaxDate Then
                            dv = m_DTP.MaxDate
                            Corrected = True
                        End If
                        If m_DTP.Value <> dv Then m_DTP.Value = dv
                    End If
                End If
                ' Corrections beep, flag the picker and queue the picker-side open of the
                ' drop-down calendar so the user can confirm the date.
                If Corrected Then
                    Ping()
                    m_DTP.m_CodeModified = True
                    ' The Label and caption arguments only satisfy MyDelegate's signature.
                    m_DTP.BeginInvoke(New MyDelegate(AddressOf DelegateMethod), New Label, "Enter a Value")
                End If
            Catch
                ' Any failure, such as a non-numeric part or an impossible date, leaves the text
                ' and Value as they were, without a beep.
                Return ' Problem
            End Try

            If Not DateEmpty() Then
                ' The Value assignments above cleared the mask, so it is applied again here.
                ' It goes before the text, because setting a mask may drop the text it finds.
                Mask = RegionMask()
                ' Widening M and d to two letters zero-pads the value so it fits the digit mask,
                ' e.g. "M/d/yyyy" gives "MM/dd/yyyy".
                Text = m_DTP.Value.ToString(Regex.Replace(Regex.Replace(UseMask, "M+", "MM"), "d+", "dd"))
            End If
            ' A corrected entry does not become the new Escape target, so Escape still returns to
            ' the text as it was before the correction.
            If Not Corrected Then
                m_sEnterDate = Text
            End If
            ' Queued so the selection is applied after this key event has returned.
            BeginInvoke(New InvokeDelegate(AddressOf DelegateMethod))
        End Sub

        Private Sub Ping()
            System.Media.SystemSounds.Beep.Play()
        End Sub

#Region "Validated Events"

        ''' <summary>
        ''' Raises SendEventOnInvalidPasteChanged; called only when the property actually changes.
        ''' </summary>
        Protected Overridable Sub OnSendEventOnInvalidPasteChanged(ByVal e As System.EventArgs)
            RaiseEvent SendEventOnInvalidPasteChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Accepts a paste when either the current text with the clipboard text spliced over the
        ''' selection, or the clipboard text alone, parses as a date under the current culture. If
        ''' neither does and the option is on, InvalidPaste is raised with the last text tried.
        ''' </summary>
        Private Function ValidatePastedText() As Boolean

            ' First, try the current selection and look for partial appends.
            Dim tempText As String = GetProposedText(Clipboard.GetText)
            ' The spliced text is tried first, so pasting "2025" over a selected year counts as a
            ' valid paste even though "2025" alone would not.
            Dim tempValidatedResult As Boolean = ValidateTextAsDate(GetProposedText(Clipboard.GetText), True)

            ' Second, if we couldn't locate the pasted value, use the entire
            ' clipboard contents.
            If Not tempValidatedResult Then
                ' Fallback for a clipboard holding a complete date.
                tempText = Clipboard.GetText
                tempValidatedResult = ValidateTextAsDate(tempText, True)
            End If

            ' If we couldn't validate the pasted content, fire the
            ' InvalidPaste event and return false.
            If Not tempValidatedResult And SendEventOnInvalidPaste Then
                ' Raised only when both attempts failed.
                OnInvalidPaste(Me, New InvalidPasteEventArgs(tempText))
            End If

            Return tempValidatedResult

        End Function

        ''' <summary>
        ''' Replaces the current selection with partialText. With "03/15/2024", the caret at 6 and 4
        ''' characters selected, pasting "2025" gives "03/15/2025".
        ''' </summary>
        Private Function GetProposedText(ByVal partialText As String) As String
            Dim currentText As String = Text
            Dim startPoint As Integer = SelectionStart
            Return currentText.Substring(0, startPoint) & partialText & currentText.Substring(startPoint + SelectionLength)
        End Function

        ''' <summary>
        ''' Returns whether DateTime.TryParse accepts the text under the current culture. The
        ''' reformatted string is assigned to the ByVal parameter, so only the Boolean reaches the
        ''' caller.
        ''' </summary>
        Private Function ValidateTextAsDate(ByVal tbxText As String, ByVal DoTest As Boolean) As Boolean

            ' The text will be validated using the current datetime format info for the format control.
            Dim thisDate As DateTime
            If DateTime.TryParse(tbxText, thisDate) Then
                ' thisDate now contains a valid datetime value. Write it back to the
                ' out paramter as a string according to how this format control will display
                ' date values.
                tbxText = thisDate.ToString("G", TypeBoxDateTimeFormat)
                Return True
            Else
                Return False
            End If
        End Function


#End Region

#Region "DTP Properties"

        ''' <summary>
        ''' Writing the same value again raises no change event.
        ''' </summary>
        <Category("Behavior")>
        <Description("Indicates whether the control sends an event when pasted input is rejected.")>
        <DefaultValue(True)>
        Public Property SendEventOnInvalidPaste() As Boolean
            Get
                Return m_SendEventOnInvalidPaste
            End Get
            Set(ByVal value As Boolean)
                ' The change event fires only on an actual change.
                If Not m_SendEventOnInvalidPaste = value Then
                    m_SendEventOnInvalidPaste = value
                    OnSendEventOnInvalidPasteChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        <Category("Behavior")>
        <Description("Occurs when the SendEventOnInvalidPaste property value changes.")>
        Public Event SendEventOnInvalidPasteChanged As EventHandler

#End Region

#Region "Custom Events"

        ''' <summary>
        ''' Performs a paste that ValidatePastedText has already accepted. It tries the spliced text
        ''' and then the clipboard alone, shows the first that parses reformatted through the
        ''' picker's Mask, and then places the caret.
        ''' </summary>
        Private Sub PasteClipboardText()

            ' WndProc calls this only after checking Clipboard.ContainsText.
            System.Diagnostics.Debug.Assert(Clipboard.ContainsText)

            Dim currentText As String = Text
            Dim startPoint As Integer = SelectionStart
            ' Text after the selection, kept to find where the pasted part ends once the result
            ' has been reformatted.
            Dim postCursorText As String = currentText.Substring(startPoint + SelectionLength)

            ' First, assume that the user is pasting a partial value and that the
            ' combination of the current value and the clipboard content
            ' results in a valid new value. If that succeeds, display
            ' the resulting value in the control.
            Dim clipboardText As String = Clipboard.GetText
            Dim proposedText As String = GetProposedText(clipboardText)
            ' Succeeds only if the spliced text parses as a date; the box then shows it
            ' reformatted.
            Dim displayed As Boolean = DisplayText(proposedText, False)
            If Not displayed Then

                ' Now assume that the user is trying to paste the complete
                ' value of the clipboard text. If it is a valid date, display
                ' it in the control.
                proposedText = clipboardText
                ' Fallback to the clipboard text as a complete date; if that fails the box is left
                ' unchanged.
                displayed = DisplayText(proposedText, False)
                If Not displayed Then
                    ' If neither assumption succeeded, return without changing the control contents.
                    Return
                End If

            End If

            ' Finally, move the cursor appropriately.
            currentText = Text
            ' If reformatting left the text exactly as proposed, the caret goes right after the
            ' pasted characters. Otherwise it goes before the unchanged tail, or to the end when
            ' the tail no longer matches.
            If currentText = proposedText Then
                ' Move cursor to the position after the pasted text.
                SelectionStart = startPoint + clipboardText.Length
            ElseIf currentText.EndsWith(postCursorText) Then
                ' Input inserted into current value. Move cursor to position after current text.
                SelectionStart = currentText.Length - postCursorText.Length
            Else
                ' Input inserted data other than at end of current value. Move cursor to end of text.
                SelectionStart = currentText.Length
            End If

        End Sub


        ''' <summary>
        ''' Parses inputText and writes it into the box formatted with the picker's Mask and the
        ''' cloned culture info, returning True. Unparsable text returns False and leaves the box
        ''' unchanged. Empty input skips parsing and formats the default DateTime.
        ''' </summary>
        Private Function DisplayText(ByVal inputText As String, ByVal applyFormatting As Boolean) As Boolean

            ' The text will be validated using the current datetime format info for the format control.
            Dim innervalue As DateTime = Nothing
            Dim isDate As Boolean = False
            If Not String.IsNullOrEmpty(inputText) Then
                Dim thisDate As DateTime
                isDate = DateTime.TryParse(inputText, thisDate)
                If isDate Then
                    innervalue = thisDate
                Else
                    ' Nothing entered, and date required.
                    Return False
                End If
            End If

            ' innervalue now contains a valid datetime value. 
            Dim displayvalue As String = innervalue.ToString(m_DTP.Mask, TypeBoxDateTimeFormat)
            ' Writing Text with a mask active goes through the MaskedTextBox, which places the
            ' characters according to the mask.
            Text = displayvalue
            Return True ' Success

        End Function


        ''' <summary>
        ''' Raises InvalidPaste with the rejected text.
        ''' </summary>
        Protected Overridable Sub OnInvalidPaste(ByVal sender As Object, ByVal e As InvalidPasteEventArgs)
            RaiseEvent InvalidPaste(sender, e)
        End Sub

        <Category("Message")>
        <Description("Occurs when the an Invalid Paste Event happens.")>
        Public Event InvalidPaste As EventHandler(Of InvalidPasteEventArgs)

#End Region

        ''' <summary>
        ''' Queued from OnEnter and OnEnterKey so it runs after the current event has returned. It
        ''' selects the whole text, except after the picker has just populated the box from the
        ''' calendar, in which case the caret goes to the start.
        ''' </summary>
        Friend Sub DelegateMethod()
            If m_LastEvent <> LastEvents.ParentPopulate Then
                SelectAll()
            Else
                SelectionStart = 0
            End If
        End Sub

        ''' <summary>
        ''' Queued on the picker when input is rejected or corrected. It focuses the picker and
        ''' sends Alt+Down to drop the calendar down, unless a calendar session is already open.
        ''' </summary>
        Friend Sub DelegateMethod(myControl As Label, myCaption As String)
            If Not m_DTP.m_bInCal Then
                m_DTP.Select()
                SendKeys.Send("%{DOWN}")
            End If
        End Sub

#Region "m_MTB Events"

        ''' <summary>
        ''' Handles two kinds of entry. A normal entry reapplies the mask and captures the Escape
        ''' target. An entry while m_LastEvent is still Validating happens when focus came back
        ''' during validation; then the typed parts are repaired and written to Value only if
        ''' something needed correcting.
        ''' </summary>
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            ' Any day held from earlier stepping is dropped on entry.
            m_ScrollHoldDay = 0
            ' Overwrite mode makes typed digits replace characters in the fixed-width mask instead
            ' of shifting the text; OnKeyDown and OnKeyPress force it again.
            If Not InsertKeyMode = InsertKeyMode.Overwrite Then InsertKeyMode = InsertKeyMode.Overwrite
            ' A normal entry shows the picker value zero-padded, keeps the text seen on entry as
            ' the Escape target (or restores it after Escape from the calendar), and applies the
            ' edit mask. A date gets the mask before its text, because setting a mask may drop the
            ' text it finds; an unchanged mask is not set again.
            If Not m_LastEvent = LastEvents.Validating Then
                If Not DateEmpty() Then
                    Mask = RegionMask()
                    Text = m_DTP.Value.ToString(Regex.Replace(Regex.Replace(UseMask, "M+", "MM"), "d+", "dd"))
                End If
                If m_DTP.m_bCalAbort Then
                    Text = m_sEnterDate
                    m_DTP.m_bCalAbort = False
                Else
                    m_sEnterDate = Text
                End If
                If Mask <> RegionMask() Then Mask = RegionMask()
                ' Queued so the selection is applied after this event has returned.
                BeginInvoke(New InvokeDelegate(AddressOf DelegateMethod))
            ElseIf Not DateEmpty() Then
                Dim y As String = Trim(ue.Year(Text))
                Dim m As String = Trim(ue.Month(Text))
                Dim d As String = Trim(ue.Day(Text))
                Dim Corrected As Boolean = False

                If m.Length = 0 Then
                    m = Now.Month.ToString
                    Corrected = True
                ElseIf m.Length > 0 Then
                    ' A month over 12 becomes the current month; month 0 is not caught by this
                    ' test.
                    If Int32.Parse(m) < 0 Or Int32.Parse(m) > 12 Then
                        m = Now.Month.ToString
                        Corrected = True
                    ElseIf d.Length > 0 Then
                        If Int32.Parse("0" & d) < 0 Then
                            d = Now.Day.ToString
                            Corrected = True
                        ElseIf Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                            d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            Corrected = True
                        ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                            d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            If y.Contains(" ") Then
                                y = Now.Year.ToString
                                Corrected = True
                            End If
                            If Date.IsLeapYear(Int32.Parse(y)) Then
                                d = (d + 1)
                                Corrected = True
                            End If
                            Corrected = True
                        ElseIf Not y.Contains(" ") Then
                            If Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 28 And Not Date.IsLeapYear(Int32.Parse(y)) Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                Corrected = True
                            End If
                        ElseIf y.Length = 0 Then
                            y = Now.Year.ToString
                        End If
                    Else
                        d = Now.Day.ToString
                        Corrected = True
                    End If
                End If
                Dim dv As Date = New Date(y, m, d)
                ' Clamping to the picker's range also counts as a correction.
                If dv < m_DTP.MinDate Then
                    dv = m_DTP.MinDate
                    Corrected = True
                ElseIf dv > m_DTP.MaxDate Then
                    dv = m_DTP.MaxDate
                    Corrected = True
                End If
                ' Value is written only when something was corrected and the date differs, so a
                ' valid re-entry leaves the text as typed.
                If Corrected And m_DTP.Value <> dv Then
                    m_DTP.Value = dv
                End If
            End If
            ' Set last, after both paths have read the previous marker.
            m_LastEvent = LastEvents.Enter
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' Records focus for the Value setter's Modified rule.
            m_LastEvent = LastEvents.GotFocus
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            ' Only a LostFocus that follows Validated hides the edit mask and shows the
            ' Format-style text. A LostFocus arriving earlier in the focus sequence leaves the
            ' masked text for validation to process.
            If m_LastEvent = LastEvents.Validated Then  ' Only time that applieslast one is when it lost focus w/o having entered the box
                m_LastEvent = LastEvents.LostFocus
                Mask = ""
                ' An empty box stays empty; otherwise the picker's display string replaces the
                ' masked digits.
                If Not DateEmpty() Then Text = m_DTP.ShowDate()
            End If
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            ' Records Leave; Validating replaces it shortly after.
            m_LastEvent = LastEvents.Leave
            MyBase.OnLeave(e)
        End Sub

        ''' <summary>
        ''' Marks validation in progress, then checks the text. Digits that do not form a date, or a
        ''' date outside MinDate..MaxDate, trigger a beep and reopen the calendar. Cancel is never
        ''' set, so focus still moves on and OnValidated repairs the value.
        ''' </summary>
        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            m_LastEvent = LastEvents.Validating
            ' GetDate is run separately for each test; a blank box passes without comment.
            If Not DateEmpty() And ue.GetDate(Text) Is Nothing Then
                Ping()
                m_DTP.m_CodeModified = True
                m_DTP.BeginInvoke(New MyDelegate(AddressOf DelegateMethod), New Label, "Enter a Value")
            Else
                If Not DateEmpty() And ue.GetDate(Text) IsNot Nothing Then
                    Dim dt As Date = ue.GetDate(Text)
                    ' The date parses but lies outside the range; OnValidated clamps it later.
                    If dt < m_DTP.MinDate Or dt > m_DTP.MaxDate Then
                        Ping()
                        m_DTP.m_CodeModified = True
                        m_DTP.BeginInvoke(New MyDelegate(AddressOf DelegateMethod), New Label, "Enter a Value")
                    End If
                End If
            End If
            MyBase.OnValidating(e)
        End Sub

        ''' <summary>
        ''' Writes the typed text back to the picker. A box with no digits becomes the empty value.
        ''' Otherwise the date is parsed, or repaired part by part when parsing fails, then clamped
        ''' and written. Modified is raised only when the digits differ from those seen on entry.
        ''' </summary>
        Protected Overrides Sub OnValidated(e As EventArgs)
            If DateEmpty() Then
                ' Clearing a box that had digits on entry counts as a modification.
                m_DTP.Value = Date.MinValue
                If Not Modified Then
                    If Regex.Replace(m_sEnterDate, "\D", "").Length <> 0 Then Modified = True
                End If
            Else
                ' A text that already forms a date skips all the repair below.
                Dim dD As Date? = ue.GetDate(Text)
                If Not dD.HasValue Then
                    Dim y As String = Trim(ue.Year(Text))
                    Dim m As String = Trim(ue.Month(Text))
                    Dim d As String = Trim(ue.Day(Text))
                    ' A blank or half-typed year becomes the current year before the two-digit
                    ' mapping.
                    If y.Contains(" ") Then
                        y = Now.Year
                    ElseIf y.Length = 0 Then
                        y = Now.Year
                    End If
                    ' Two-digit mapping: "25" gives 2025 and "60" gives 1960 with the default
                    ' settings; four-digit years pass unchanged.
                    If Int32.Parse(y) <= m_mtbHigh2DigitYear Then
                        y = (m_mtbHigh2DigitCentury + y).ToString
                    ElseIf Int32.Parse(y) < 100 Then
                        y = (m_mtbHigh2DigitCentury - 100 + y)
                    End If
                    ' A blank month takes the current month, and the day is then checked against
                    ' that month's length.
                    If m.Length = 0 Then
                        m = Now.Month.ToString
                        If d.Length > 0 Then
                            If Int32.Parse("0" & d) < 1 Then
                                d = Now.Day.ToString
                            End If
                            ' Non-February days past the month end are cut to the table value.
                            If Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                If Not y.Contains(" ") Then
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                End If
                            ElseIf Not y.Contains(" ") And y.Length > 0 Then
                                ' February 29 with a typed non-leap year becomes 28.
                                If Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 28 And Not Date.IsLeapYear(Int32.Parse(y)) Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                ElseIf Int32.Parse(m) = 2 Then
                                    y = Now.Year.ToString
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                End If
                            Else
                                y = Now.Year.ToString
                                d = d
                            End If
                        Else
                            ' Blank month and blank day both take today's values, still cut to the
                            ' month's length below.
                            d = Now.Day.ToString
                            If Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                If Not y.Contains(" ") Then
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                End If
                            ElseIf Not y.Contains(" ") And y.Length > 0 Then
                                If Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 28 And Not Date.IsLeapYear(Int32.Parse(y)) Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                ElseIf Int32.Parse(m) = 2 Then
                                    y = Now.Year.ToString
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                End If
                            Else
                                y = Now.Year.ToString
                                d = d
                            End If
                        End If
                    ElseIf m.Length > 0 Then
                        ' A month outside 1 to 12 falls back to the current month here; unlike
                        ' OnEnterKey, month 0 is caught.
                        If Int32.Parse(m) < 1 Or Int32.Parse(m) > 12 Then
                            m = Now.Month.ToString
                        End If
                        If d.Length > 0 Then
                            ' A day of 0 takes today's day, then is cut to the month's length.
                            If Int32.Parse("0" & d) < 1 Then
                                d = Now.Day.ToString
                                If Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                    If Not y.Contains(" ") Then
                                        If Date.IsLeapYear(Int32.Parse(y)) Then
                                            d = (d + 1)
                                        End If
                                    Else
                                        y = Now.Year.ToString
                                        If Date.IsLeapYear(Int32.Parse(y)) Then
                                            d = (d + 1)
                                        End If
                                    End If
                                End If
                            Else
                                ' Day present and nonzero: cut to the month's length, using the
                                ' current year for February when the typed year is incomplete.
                                If Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                                    d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                    If Not y.Contains(" ") Then
                                        If Date.IsLeapYear(Int32.Parse(y)) Then
                                            d = (d + 1)
                                        End If
                                    Else
                                        y = Now.Year.ToString
                                        If Date.IsLeapYear(Int32.Parse(y)) Then
                                            d = (d + 1)
                                        End If
                                    End If
                                ElseIf Not y.Contains(" ") Then
                                    If Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 28 And Not Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                    End If
                                Else
                                    y = Now.Year.ToString
                                    d = d
                                End If
                            End If
                        Else
                            ' Month present, day blank: today's day, cut to the month's length.
                            d = Now.Day.ToString
                            If Not Int32.Parse(m) = 2 And Int32.Parse("0" & d) > m_iLastDayOfMonth(Int32.Parse(m) - 1) Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                            ElseIf Int32.Parse(m) = 2 And Int32.Parse("0" & d) > 29 Then
                                d = m_iLastDayOfMonth(Int32.Parse(m) - 1).ToString
                                If Not y.Contains(" ") Then
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                Else
                                    y = Now.Year.ToString
                                    If Date.IsLeapYear(Int32.Parse(y)) Then
                                        d = (d + 1)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Built from the repaired strings; the parts are converted to numbers by the
                    ' Date constructor.
                    dD = New Date(y, m, d)
                End If
                ' Clamps the parsed or repaired date into the picker's range.
                If dD <= m_DTP.MinDate Then
                    dD = m_DTP.MinDate
                ElseIf dD > m_DTP.MaxDate Then
                    dD = m_DTP.MaxDate
                End If

                ' m_LastEvent is still Validating here, so the Value setter leaves the Modified
                ' flag alone.
                m_DTP.Value = dD.Value
                If Not Modified Then
                    ' Compares digits only, so reformatting alone is not a change: entering
                    ' "3/5/2024" and ending with "03/05/2024" still counts as a change ("352024"
                    ' against "03052024"), but an unchanged "03/05/2024" does not.
                    If Not Regex.Replace(m_sEnterDate, "\D", "") = Regex.Replace(m_DTP.Value.ToString(Regex.Replace(Regex.Replace(UseMask, "M+", "MM"), "d+", "dd")), "\D", "") Then Modified = True
                End If
            End If
            MyBase.OnValidated(e)
            ' Set after the base call, so the Validated marker is in place when LostFocus follows.
            m_LastEvent = LastEvents.Validated
        End Sub

        ''' <summary>
        ''' Handles editing keys before the MaskedTextBox sees them. Enter commits; Delete and
        ''' Shift+Backspace clear; Backspace blanks single characters but keeps separators; Left and
        ''' Right pad a part when leaving it; Up and Down step a part; Escape restores the entry
        ''' text; digits auto-pad month and day. SuppressKeyPress stops the box from also inserting
        ''' the character.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' Character of the key, used for the digit test and for the text written into the
            ' parts.
            Dim Char_Pressed As Char = KeyValueToChar(e.KeyValue)
            Dim curloc As Integer = SelectionStart
            Dim SelText() As Char = Text.ToCharArray()
            ' Index of the last selected character, and how many selected positions lie past the
            ' end of the text (positive only then). With 8 characters, start 6 and length 4: end
            ' 9, clamped to 7 below, and 2 past the end.
            Dim InitialSelectionEnd As Integer = curloc + SelectionLength - 1
            Dim InitialSelectionEndPastString As Integer = curloc + SelectionLength - Text.Length
            Dim initLen As Integer = SelectionLength

            ' Part positions come from the mask, so they are fixed no matter what has been typed.
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)
            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)


            If Not InsertKeyMode = InsertKeyMode.Overwrite Then InsertKeyMode = InsertKeyMode.Overwrite
            ' Keeps the selection end inside the text for the blanking loops.
            If InitialSelectionEnd >= Text.Length Then InitialSelectionEnd = Text.Length - 1

            If e.KeyCode = Keys.Return Then
                ' Enter commits and repairs the text through OnEnterKey instead of the box's
                ' default handling.
                OnEnterKey()
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.Insert Then
                ' Insert cannot switch the box out of overwrite mode.
                If Not InsertKeyMode = InsertKeyMode.Overwrite Then InsertKeyMode = InsertKeyMode.Overwrite
            ElseIf e.KeyCode = Keys.Delete Then
                ' Delete empties the whole text regardless of the selection; the control reads
                ' back as empty.
                m_ScrollHoldDay = 0
                Text = ""
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.Back Then
                m_ScrollHoldDay = 0
                ' Shift+Backspace also empties the whole text.
                If e.Shift Then
                    Text = ""
                    e.Handled = True
                    Exit Sub
                End If
                ' Always true at this point, because overwrite mode was forced above.
                If InsertKeyMode = InsertKeyMode.Overwrite Then
                    ' Nothing lies before the caret and nothing is selected, so the key is
                    ' swallowed.
                    If curloc = 0 And initLen = 0 Then
                        e.Handled = True
                        Exit Sub
                    End If

                    ' A selection is blanked in place with spaces, separators kept, so every part
                    ' keeps its position.
                    If SelectionLength > 0 Then
                        ' Back delete a Selection
                        For i As Integer = curloc To InitialSelectionEnd
                            If Not ue.GetLocType(i) = ue.m_ueDateSeperator Then ' if in Seperator location then do not delete
                                SelText(i) = " "c
                            End If
                        Next
                        Text = New String(SelText)
                        If InitialSelectionEndPastString > 0 Then Text = Text.PadRight(InitialSelectionEndPastString)
                        SelectionStart = curloc
                        SelectionLength = 0
                        e.Handled = True
                        Exit Sub
                    End If
                    ' At the start with nothing selected there is nothing to delete.
                    If curloc = 0 Then
                        SelectionStart = curloc
                        SelectionLength = 0
                        e.Handled = True
                        Exit Sub
                    End If
                    ' Caret right after a separator: the character before the separator is blanked
                    ' and the caret moves onto it. In "03/15/2024" with the caret at 3, the result
                    ' is "0 /15/2024" with the caret at 1.
                    If ue.GetLocType(Me.SelectionStart - 1) = ue.m_ueDateSeperator Then
                        If Text.Length - Me.SelectionStart - 1 > 0 Then ' some text past the m_sEnterDate
                            Text = Text.Remove(curloc - 2, 1).Insert(curloc - 2, " ")
                            Me.SelectionStart = curloc - 2
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    ' Otherwise the character before the caret is blanked and the caret steps
                    ' back: caret 5 in "03/15/2024" gives "03/1 /2024" with the caret at 4. At the
                    ' very end of the text the key goes on to the box's default handling.
                    If Not ue.GetLocType(curloc - 1) = ue.m_ueDateSeperator Then
                        If Text.Length - curloc > 0 Then ' some text past the m_sEnterDate
                            Text = Text.Remove(curloc - 1, 1).Insert(curloc - 1, " ")
                            Me.SelectionStart = curloc - 1
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                End If
            ElseIf e.KeyCode = Keys.Right And Not e.Shift Then
                ' Right on the last character of a part first writes that part zero-padded from
                ' the repaired date, then jumps two positions, over the separator. "03/5 /2024"
                ' with the caret at 4 becomes "03/05/2024" with the caret at 6.
                If (Me.SelectionStart = CurrentDayPart(2) Or Me.SelectionStart = CurrentMonthPart(2) Or Me.SelectionStart = CurrentYearPart(2)) Then
                    Dim dv As Date = GetInputValidDate()
                    curloc = Me.SelectionStart
                    ' Refreshes UserEntry's text so the parameterless Day, Month and Year read the
                    ' current content.
                    ue.m_ueText = Text
                    If Me.SelectionStart = CurrentDayPart(2) Then
                        ' A day that is already padded, or that reads as zero or blank, is left
                        ' alone.
                        If Not ue.Day = Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2) And CInt("0" & ue.Day.Trim) > 0 Then
                            ' Insert when the text ends before the part, replace one character
                            ' when only one exists, otherwise replace both.
                            If CurrentDayPart(1) + 1 > Text.Length Then
                                Text = Text.Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            ElseIf CurrentDayPart(1) + 2 > Text.Length Then
                                Text = Text.Remove(CurrentDayPart(1), 1).Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            Else
                                Text = Text.Remove(CurrentDayPart(1), 2).Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            End If
                        End If
                    ElseIf Me.SelectionStart = CurrentMonthPart(2) Then
                        If Not ue.Month = Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2) And CInt("0" & ue.Month.Trim) > 0 Then
                            If CurrentMonthPart(1) + 1 > Text.Length Then
                                Text = Text.Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            ElseIf CurrentMonthPart(1) + 2 > Text.Length Then
                                Text = Text.Remove(CurrentMonthPart(1), 1).Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            Else
                                Text = Text.Remove(CurrentMonthPart(1), 2).Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            End If
                        End If
                    ElseIf Me.SelectionStart = CurrentYearPart(2) Then
                        ' A half-typed year is replaced by the repaired year. Its rightmost digits
                        ' fill the slot width, so a two-letter year slot gets "24" from 2024.
                        Dim YearPartString As String = ue.Year.Trim
                        If YearPartString.Contains(" ") Then
                            If CurrentYearPart(1) + 1 > Text.Length Then
                                Text = Text.Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, 4))
                            ElseIf CurrentYearPart(2) + 1 > Text.Length Then
                                Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, CurrentYearPart(2) - CurrentYearPart(1) + 1))
                            Else
                                Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, CurrentYearPart(2) - CurrentYearPart(1) + 1))
                            End If
                        Else
                            ' A complete year that differs numerically from the repaired one is
                            ' rewritten the same way.
                            If Not CInt("0" & ue.Year.Trim) = dv.Year Then
                                If CurrentYearPart(1) + 1 > Text.Length Then
                                    Text = Text.Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, 4))
                                ElseIf CurrentYearPart(2) + 1 > Text.Length Then
                                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, CurrentYearPart(2) - CurrentYearPart(1) + 1))
                                Else
                                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), Microsoft.VisualBasic.Right("0" & dv.Year.ToString, CurrentYearPart(2) - CurrentYearPart(1) + 1))
                                End If
                            End If
                        End If
                    End If
                    ' Skips the last character and the separator, landing on the start of the next
                    ' part.
                    SelectionStart = curloc + 2
                    SelectionLength = 0
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            ElseIf e.KeyCode = Keys.Left And Not e.Shift Then
                ' Left on the first character of a day or month pads that part and jumps two
                ' positions back onto the last character of the previous part. Year parts and
                ' positions 0 and 1 are left to the default handling.
                If (Me.SelectionStart = CurrentDayPart(1) Or Me.SelectionStart = CurrentMonthPart(1) Or Me.SelectionStart = CurrentYearPart(1)) And (Me.SelectionStart > 1) Then
                    Dim dv As Date = GetInputValidDate()
                    curloc = Me.SelectionStart
                    ue.m_ueText = Text
                    If Me.SelectionStart = CurrentDayPart(1) Then
                        If Not ue.Day = Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2) And CInt("0" & ue.Day.Trim) > 0 Then
                            If CurrentDayPart(1) + 1 > Text.Length Then
                                Text = Text.Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            ElseIf CurrentDayPart(1) + 2 > Text.Length Then
                                Text = Text.Remove(CurrentDayPart(1), 1).Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            Else
                                Text = Text.Remove(CurrentDayPart(1), 2).Insert(CurrentDayPart(1), Microsoft.VisualBasic.Right("0" & dv.Day.ToString, 2))
                            End If
                        End If
                    ElseIf Me.SelectionStart = CurrentMonthPart(1) Then
                        If Not ue.Month = Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2) And CInt("0" & ue.Month.Trim) > 0 Then
                            If CurrentMonthPart(1) + 1 > Text.Length Then
                                Text = Text.Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            ElseIf CurrentMonthPart(1) + 2 > Text.Length Then
                                Text = Text.Remove(CurrentMonthPart(1), 1).Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            Else
                                Text = Text.Remove(CurrentMonthPart(1), 2).Insert(CurrentMonthPart(1), Microsoft.VisualBasic.Right("0" & dv.Month.ToString, 2))
                            End If
                        End If
                    End If
                    ' From the day start at 3 in "MM/dd/yyyy", the caret lands at 1, the last
                    ' month digit.
                    SelectionStart = curloc - 2
                    SelectionLength = 0
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            ElseIf e.KeyCode = Keys.Up Then
                ' Up and Down step the part under the caret; the keystroke itself is suppressed.
                DatePartUp()
                e.Handled = True
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Down Then
                DatePartDown()
                e.Handled = True
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                m_ScrollHoldDay = 0
                ' Escape restores the text captured on entry or after the last clean Enter.
                Text = m_sEnterDate
                SelectionStart = 0
                e.Handled = True
            ElseIf InStr("0123456789", Char_Pressed) > 0 Then
                m_ScrollHoldDay = 0
                ' Shift with a digit key empties the text.
                If e.Shift Then
                    Text = ""
                    e.Handled = True
                    Exit Sub
                End If
                If InsertKeyMode = InsertKeyMode.Overwrite Then
                    ' A selection is blanked first, as for Backspace, but here the key goes on to
                    ' be typed.
                    If SelectionLength > 0 Then
                        ' Back delete a Selection
                        For i As Integer = curloc To InitialSelectionEnd
                            If Not ue.GetLocType(i) = ue.m_ueDateSeperator Then ' if in Seperator location then do not delete
                                SelText(i) = " "c
                            End If
                        Next
                        Text = New String(SelText)
                        If InitialSelectionEndPastString > 0 Then Text = Text.PadRight(InitialSelectionEndPastString)
                        SelectionStart = curloc
                        SelectionLength = 0
                    End If
                End If

                ' Refreshes UserEntry's text for the part checks that follow.
                ue.m_ueText = Text

                ' Year Section
                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart <= CurrentYearPart(2) Then ' if it is first - 1 or before the last year part
                    ' A caret on the separator just before the year moves into the year slot.
                    If (SelectionStart = CurrentYearPart(1) - 1) Then
                        SelectionStart = SelectionStart + 1
                    End If
                    If Val(Char_Pressed) > 3 Then
                        ' in first slot beyond or equal to 3 is year and under3 prefix , insert a 0 and the pressed char
                        SelectionStart = SelectionStart
                    Else
                        SelectionStart = SelectionStart
                    End If
                End If
                ' month Section

                If SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(2) Then
                    ' Month section. No month run at all yet: a 2 to 9 typed at the month start is
                    ' written as "0" plus the digit, so "5" gives "05" and the caret moves past
                    ' the month.
                    If ue.Month.Length = 0 Then
                        ' Presently nothing in month
                        If Val(Char_Pressed) > 1 And (SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) + 1) Then
                            Text = Text.Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 1
                        ElseIf Val(Char_Pressed) > 0 And Val(Char_Pressed) < 2 And SelectionStart = CurrentMonthPart(1) + 1 Then
                            Text = Text.Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 1
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentMonthPart(1) + 1 Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        End If
                    ElseIf ue.Month.Length = 1 Then
                        ' Presently something in month
                        If Val(Char_Pressed) > 1 And SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) Then
                            Text = Text.Remove(CurrentMonthPart(1), 1).Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 1
                        ElseIf Val(Char_Pressed) > 2 And ((SelectionStart = CurrentMonthPart(2) And InStr("123456789", Text.Substring(CurrentMonthPart(1), 1)) > 0) Or (SelectionStart = CurrentMonthPart(1) + 1 And Text.Substring(CurrentMonthPart(1), 1) = "2")) Then
                            Text = Text.Remove(CurrentMonthPart(1), 1).Insert(CurrentMonthPart(1), "0" & Text.Substring(CurrentMonthPart(1), 1))
                            SelectionStart = CurrentMonthPart(2) + 1
                        ElseIf ((Val(Char_Pressed) = 2 Or Val(Char_Pressed) = 3) And SelectionStart = CurrentMonthPart(1) + 1 And InStr("23", Text.Substring(CurrentMonthPart(1), 1)) > 0) Or (Val(Char_Pressed) = 1 And SelectionStart = CurrentMonthPart(1) + 1 And InStr("23456789", Text.Substring(CurrentMonthPart(1), 1)) > 0) Then
                            Text = Text.Remove(CurrentMonthPart(1), 1).Insert(CurrentMonthPart(1), "0" & Text.Substring(CurrentMonthPart(1), 1))
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 1
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentMonthPart(2) And Text.Substring(CurrentMonthPart(1), 1) = "0" Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        ElseIf Val(Char_Pressed) = 0 Then
                            SelectionStart = SelectionStart
                        Else
                            SelectionStart = SelectionStart
                        End If
                    Else
                        ' have 2 digits in Month
                        If Val(Char_Pressed) > 1 And SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        ElseIf Val(Char_Pressed) > 2 And SelectionStart = CurrentMonthPart(2) And InStr("123456789", Text.Substring(CurrentMonthPart(1), 1)) > 0 Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), "0" & Text.Substring(CurrentMonthPart(1), 1))
                            SelectionStart = CurrentMonthPart(2) + 2
                            If SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1) + 1 Then ' in the day part
                                ' Over 3 it fills the day as "0" plus the digit. Typing "1" then
                                ' "5" in MM/dd/yyyy gives month 01 and day 05, with the caret
                                ' moved on into the year.
                                If Val(Char_Pressed) > 3 Then
                                    If Text.Length >= SelectionStart + 2 Then
                                        Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1)
                                    ElseIf Text.Length = SelectionStart + 1 Then
                                        Text = Text.Remove(CurrentDayPart(1), 1)
                                    End If
                                    Text = Text.Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    SelectionStart = CurrentDayPart(2) + 2
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                Else
                                    ' A 3 is written as the day's first digit followed by a blank,
                                    ' with the caret on the second day position.
                                    If Text.Length >= SelectionStart + 2 Then
                                        Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1)
                                    ElseIf Text.Length = SelectionStart + 1 Then
                                        Text = Text.Remove(CurrentDayPart(1), 1)
                                    End If
                                    Text = Text.Insert(CurrentDayPart(1), Char_Pressed & Space(1))
                                    SelectionStart = CurrentDayPart(1) + 1
                                    SelectionLength = 0
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                End If
                            End If
                        ElseIf Val(Char_Pressed) = 2 And SelectionStart = CurrentMonthPart(1) + 1 And Text.Substring(CurrentMonthPart(1), 1) = "2" Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), "0" & Text.Substring(CurrentMonthPart(1), 1))
                            SelectionStart = CurrentMonthPart(2) + 2
                        ElseIf ((Val(Char_Pressed) = 2 Or Val(Char_Pressed) = 3) And SelectionStart = CurrentMonthPart(1) + 1 And InStr("23", Text.Substring(CurrentMonthPart(1), 1)) > 0) Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), "0" & Text.Substring(CurrentMonthPart(1), 1))
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        ElseIf Val(Char_Pressed) = 2 And SelectionStart = CurrentMonthPart(1) And InStr("0123456789", Text.Substring(CurrentMonthPart(1) + 1, 1)) > 0 Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), Char_Pressed & " ")
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(1) + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        ElseIf Val(Char_Pressed) = 1 And SelectionStart = CurrentMonthPart(1) And InStr("3456789", Text.Substring(CurrentMonthPart(1) + 1, 1)) > 0 Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), Char_Pressed & " ")
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(1) + 1
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentMonthPart(2) And (Text.Substring(CurrentMonthPart(1), 1) = "0" Or Text.Substring(CurrentMonthPart(1), 1) = " ") Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        ElseIf InStr("012", Val(Char_Pressed)) > 0 And InStr("1", Text.Substring(CurrentMonthPart(1), 1)) And (SelectionStart = CurrentMonthPart(2)) Then
                            Text = Text.Remove(CurrentMonthPart(2), 1).Insert(CurrentMonthPart(2), Char_Pressed)
                            SelectionStart = CurrentMonthPart(2) + 2
                            e.Handled = True
                            e.SuppressKeyPress = True
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        ElseIf Val(Char_Pressed) = 0 Then
                            SelectionStart = SelectionStart
                        ElseIf SelectionStart = CurrentMonthPart(1) + 1 And (Text.Substring(CurrentMonthPart(1), 1) = " " Or Text.Substring(CurrentMonthPart(1), 1) = "0") Then
                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1).Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentMonthPart(2) + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        Else
                            SelectionStart = SelectionStart
                        End If
                    End If
                    ' day section
                ElseIf SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(2) Then
                    If ue.Day.Length = 0 Then
                        ' Presently nothing in day
                        If (Val(Char_Pressed) > 3 And (SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1) + 1)) Or ((Val(Char_Pressed) > 0 And Val(Char_Pressed) < 4 And SelectionStart = CurrentDayPart(1) + 1)) Then
                            Text = Text.Insert(CurrentDayPart(1), "0" & Char_Pressed)
                            e.Handled = True
                            e.SuppressKeyPress = True
                            SelectionStart = CurrentDayPart(2) + 1
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentDayPart(1) + 1 Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        End If
                    ElseIf ue.Day.Length = 1 Then
                        ' Presently something in day
                        If Val(Char_Pressed) > 3 Then
                            ' One day digit present: a 4 to 9 at the start becomes "0" plus the
                            ' digit.
                            If (SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1)) Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                e.Handled = True
                                e.SuppressKeyPress = True
                                SelectionStart = CurrentDayPart(2) + 1
                            ElseIf SelectionStart = CurrentDayPart(1) + 1 And Text.Substring(CurrentDayPart(1), 1) = "3" Then
                                Text = Text.Remove(CurrentDayPart(1), 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                                SelectionStart = CurrentDayPart(2) + 1
                            End If
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentDayPart(2) And Text.Substring(CurrentDayPart(1), 1) = "0" Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        ElseIf (Val(Char_Pressed) = 3 And SelectionStart = CurrentDayPart(1) + 1 And InStr("23", Text.Substring(CurrentDayPart(1), 1)) > 0) Then
                            Text = Text.Remove(CurrentDayPart(1), 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                            SelectionStart = CurrentDayPart(2) + 1
                        ElseIf Val(Char_Pressed) = 2 And SelectionStart = CurrentDayPart(1) + 1 And InStr("3", Text.Substring(CurrentDayPart(1), 1)) > 0 Then
                            Text = Text.Remove(CurrentDayPart(1), 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                            SelectionStart = CurrentDayPart(2) + 1
                        Else
                            SelectionStart = SelectionStart
                        End If
                    Else
                        ' 2 digits in day
                        If Val(Char_Pressed) > 3 Then
                            ' Two day characters present: a 4 to 9 at the start becomes "0" plus
                            ' the digit and the caret moves past the separator, selecting the year
                            ' if it lands there.
                            If (SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1)) Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                e.Handled = True
                                e.SuppressKeyPress = True
                                SelectionStart = CurrentDayPart(2) + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                            ElseIf SelectionStart = CurrentDayPart(1) + 1 And Text.Substring(CurrentDayPart(1), 1) = "3" Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                                SelectionStart = CurrentDayPart(2) + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                                If SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) + 1 Then
                                    If Val(Char_Pressed) > 1 Then
                                        If Text.Length >= SelectionStart + 2 Then
                                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1)
                                        ElseIf Text.Length = SelectionStart + 1 Then
                                            Text = Text.Remove(CurrentMonthPart(1), 1)
                                        End If
                                        Text = Text.Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                                        e.Handled = True
                                        e.SuppressKeyPress = True
                                        SelectionStart = CurrentMonthPart(2) + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                    End If
                                End If
                            ElseIf (SelectionStart = CurrentDayPart(1) + 1 And (Text.Substring(CurrentDayPart(1), 1) >= "0" And Text.Substring(CurrentDayPart(1), 1) <= "2")) Then
                                Text = Text.Remove(CurrentDayPart(2), 1).Insert(CurrentDayPart(2), Char_Pressed)
                                e.Handled = True
                                e.SuppressKeyPress = True
                                SelectionStart = CurrentDayPart(2) + 2

                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                            ElseIf SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) Then
                                ' Other second-position cases: a 0 after a 0 or a blank is
                                ' swallowed, a blank first digit gets a leading 0, and otherwise
                                ' the first digit is kept and the pressed one appended.
                                If Val(Char_Pressed) = 0 And SelectionStart = CurrentDayPart(2) And (Text.Substring(CurrentDayPart(1), 1) = "0" Or Text.Substring(CurrentDayPart(1), 1) = " ") Then
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    Exit Sub
                                ElseIf SelectionStart = CurrentDayPart(1) + 1 And Text.Substring(CurrentDayPart(1), 1) = " " Then
                                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    SelectionStart = CurrentDayPart(2) + 2
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                Else
                                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), Text.Substring(CurrentDayPart(1), 1) & Char_Pressed)
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    SelectionStart = CurrentDayPart(2) + 2
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                End If
                            End If
                        ElseIf Val(Char_Pressed) = 0 And SelectionStart = CurrentDayPart(2) And (Text.Substring(CurrentDayPart(1), 1) = "0" Or Text.Substring(CurrentDayPart(1), 1) = " ") Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        ElseIf Val(Char_Pressed) = 3 And SelectionStart = CurrentDayPart(1) + 1 And InStr("3", Text.Substring(CurrentDayPart(1), 1)) > 0 Then
                            Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                            SelectionStart = CurrentDayPart(2) + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                            If SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) + 1 Then
                                If Val(Char_Pressed) > 1 Then
                                    If Text.Length >= SelectionStart + 2 Then
                                        Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1)
                                    ElseIf Text.Length = SelectionStart + 1 Then
                                        Text = Text.Remove(CurrentMonthPart(1), 1)
                                    End If
                                    Text = Text.Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    SelectionStart = CurrentMonthPart(2) + 2
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                End If
                            End If
                        Else
                            ' A 3 at the day start in February can only mean the 3rd, so it is
                            ' written as "03" straight away.
                            If Val(Char_Pressed) = 3 And (SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1) And (ue.Month.Trim = "2" Or ue.Month.Trim = "02")) Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                SelectionStart = CurrentDayPart(2) + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                                e.Handled = True
                                e.SuppressKeyPress = True
                                Exit Sub
                            ElseIf Val(Char_Pressed) = 3 And (SelectionStart = CurrentDayPart(1) And InStr("23456789", Text.Substring(CurrentDayPart(1) + 1, 1)) > 0) Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), Char_Pressed & Space(1))
                                e.Handled = True
                                e.SuppressKeyPress = True
                                SelectionStart = CurrentDayPart(1) + 1
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                            ElseIf Val(Char_Pressed) = 2 And (SelectionStart = CurrentDayPart(1) + 1 And InStr("3", Text.Substring(CurrentDayPart(1), 1)) > 0) Then
                                Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Text.Substring(CurrentDayPart(1), 1))
                                SelectionStart = CurrentDayPart(2) + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                                If SelectionStart >= CurrentMonthPart(1) - 1 And SelectionStart <= CurrentMonthPart(1) + 1 Then
                                    If Val(Char_Pressed) > 1 Then
                                        If Text.Length >= SelectionStart + 2 Then
                                            Text = Text.Remove(CurrentMonthPart(1), CurrentMonthPart(2) - CurrentMonthPart(1) + 1)
                                        ElseIf Text.Length = SelectionStart + 1 Then
                                            Text = Text.Remove(CurrentMonthPart(1), 1)
                                        End If
                                        Text = Text.Insert(CurrentMonthPart(1), "0" & Char_Pressed)
                                        e.Handled = True
                                        e.SuppressKeyPress = True
                                        SelectionStart = CurrentMonthPart(2) + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                    End If
                                End If
                            ElseIf SelectionStart = CurrentDayPart(2) Then
                                ' Typing on the second day position: a result of 31 is checked
                                ' against the month first.
                                Dim tempText As String = Text
                                tempText = tempText.Remove(CurrentDayPart(2), 1).Insert(CurrentDayPart(2), Char_Pressed)
                                If tempText.Substring(CurrentDayPart(1), 1) & Char_Pressed = "31" Then
                                    Dim tMonth As String = ue.Month.Trim
                                    If tMonth.Length > 0 Then
                                        If CInt(tMonth) <> 2 And CInt(tMonth) > 0 And CInt(tMonth) < 13 Then
                                            ' A month shorter than 31 days turns a typed 31 into
                                            ' day 03, and the 1 is carried into the start of the
                                            ' year. Day "3_" in April with a 1 typed becomes day
                                            ' 03 and a year beginning with 1.
                                            If m_iLastDayOfMonth(CInt(tMonth) - 1) < 31 Then
                                                Text = Text.Remove(CurrentDayPart(1), 2).Insert(CurrentDayPart(1), "03")
                                                SelectionStart = CurrentDayPart(2) + 2
                                                If Text.Length > SelectionStart Then ' some text past the m_sEnterDate
                                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) And Text.Length - CurrentYearPart(1) >= CurrentYearPart(2) Then
                                                        Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), Char_Pressed & New String(" "c, CurrentYearPart(2) - CurrentYearPart(1)))
                                                        SelectionStart = CurrentYearPart(1) + 1
                                                    ElseIf Text.Length - CurrentYearPart(2) >= 0 Then
                                                        Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), Char_Pressed & New String(Chr(0), Text.Length - CurrentYearPart(1)))
                                                    Else
                                                        Text = Text & Char_Pressed
                                                    End If
                                                Else
                                                    Text = Text & Char_Pressed
                                                End If
                                            Else
                                                ' Months with 31 days, February, and a blank month
                                                ' take the digit as typed.
                                                Text = Text.Remove(CurrentDayPart(2), 1).Insert(CurrentDayPart(2), Char_Pressed)
                                                SelectionStart = CurrentDayPart(2) + 2
                                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                                End If
                                            End If
                                        Else
                                            Text = Text.Remove(CurrentDayPart(2), 1).Insert(CurrentDayPart(2), Char_Pressed)
                                            SelectionStart = CurrentDayPart(2) + 2
                                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                            End If
                                        End If
                                    Else
                                        Text = Text.Remove(CurrentDayPart(2), 1).Insert(CurrentDayPart(2), Char_Pressed)
                                        SelectionStart = CurrentDayPart(2) + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                    End If
                                    ' The 31 case is fully handled here; the key is not passed on.
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                End If
                                ' Also runs after the 31 check. When that moved the caret out of
                                ' the day, this block is skipped.
                                If SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) Then
                                    If Val(Char_Pressed) = 0 And SelectionStart = CurrentDayPart(2) And (Text.Substring(CurrentDayPart(1), 1) = "0" Or Text.Substring(CurrentDayPart(1), 1) = " ") Then
                                        e.Handled = True
                                        e.SuppressKeyPress = True
                                        Exit Sub
                                    ElseIf SelectionStart = CurrentDayPart(1) + 1 And (Text.Substring(CurrentDayPart(1), 1) = "0" Or Text.Substring(CurrentDayPart(1), 1) = " ") Then
                                        Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), "0" & Char_Pressed)
                                        e.Handled = True
                                        e.SuppressKeyPress = True
                                        SelectionStart = CurrentDayPart(2) + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                    Else
                                        Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), Text.Substring(CurrentDayPart(1), 1) & Char_Pressed)
                                        e.Handled = True
                                        e.SuppressKeyPress = True
                                        SelectionStart = CurrentDayPart(2) + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                    End If
                                End If
                            Else
                                ' Any other digit at the day start is written followed by a blank,
                                ' with the caret on the second position.
                                If SelectionStart >= CurrentDayPart(1) - 1 And SelectionStart <= CurrentDayPart(1) Then
                                    Text = Text.Remove(CurrentDayPart(1), CurrentDayPart(2) - CurrentDayPart(1) + 1).Insert(CurrentDayPart(1), Char_Pressed & Space(1))
                                    e.Handled = True
                                    e.SuppressKeyPress = True
                                    SelectionStart = CurrentDayPart(2)
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Once the caret reaches a separator, the text so far is checked. If it no longer
                ' forms a date, the key is swallowed and OnEnterKey repairs and commits it.
                If ue.GetLocType(SelectionStart) = ue.m_ueDateSeperator Or ue.GetLocType(SelectionStart) = "/" Or ue.GetLocType(SelectionStart) = "-" Or ue.GetLocType(SelectionStart) = "-" Then ' if in seperator then validate
                    If ue.Validate(Text) = False Then
                        e.Handled = True
                        e.SuppressKeyPress = True
                        OnEnterKey()
                    End If
                End If
            End If
            ' Keys not handled above reach the MaskedTextBox's default processing.
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>
        ''' Handles separator characters and spaces. A separator typed inside a day or month pads a
        ''' single digit and jumps to the next part; typed in the year, it expands the year. A space
        ''' blanks characters without disturbing separators. Digits reach here only after OnKeyDown
        ''' let them through.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)
            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim curloc As Integer = Me.SelectionStart
            If Not InsertKeyMode = InsertKeyMode.Overwrite Then InsertKeyMode = InsertKeyMode.Overwrite
            ' Accepts the culture's date separator and also "/", "-" and ".", whatever the mask
            ' uses.
            If e.KeyChar = DateTimeFormatInfo.CurrentInfo.DateSeparator Or e.KeyChar = "/" Or e.KeyChar = "-" Or e.KeyChar = "." Then
                m_ScrollHoldDay = 0
                If Me.SelectionStart >= 1 Then
                    ' Caret inside a part: neither the character before it nor the one at it is a
                    ' separator.
                    If Not ue.GetLocType(Text, Me.SelectionStart - 1) = ue.m_ueDateSeperator And Not ue.GetLocType(Text, Me.SelectionStart) = ue.m_ueDateSeperator Then
                        If Text.Length > Me.SelectionStart Then ' some text past the m_sEnterDate
                            ' The next character after the caret is a separator, so the caret is
                            ' on a part's last position.
                            If ue.GetLocType(Text, Me.SelectionStart + 1) = ue.m_ueDateSeperator Then
                                ' next char is a seperator
                                If Me.SelectionStart = CurrentMonthPart(2) Then
                                    ' cursor in the last digit of the month - mm
                                    If Text.Length > Me.SelectionStart - 1 Then ' some text past the m_sEnterDate
                                        ' A nonzero single month digit is padded, e.g. "5" then
                                        ' "/" gives "05", and the caret jumps to the next part.
                                        If Text.Substring(Me.SelectionStart - 1, 1) > "0" Then
                                            Text = Text.Remove(Me.SelectionStart - 1, 2).Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                            e.KeyChar = Chr(0)
                                            e.Handled = True
                                            SelectionStart = curloc + 2
                                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                            End If
                                            Exit Sub
                                        Else
                                            ' A single 0 cannot be a month, so the separator is
                                            ' swallowed with a beep.
                                            e.KeyChar = Chr(0)
                                            e.Handled = True
                                            SelectionStart = Me.SelectionStart
                                            Ping()
                                            Exit Sub
                                        End If
                                    Else
                                        Text = Text.Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                        e.KeyChar = Chr(0)
                                        e.Handled = True
                                        SelectionStart = curloc + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                        Exit Sub
                                    End If
                                ElseIf Me.SelectionStart = CurrentDayPart(2) Then
                                    ' cursor in the last digit of the day - dd
                                    If Text.Length > Me.SelectionStart - 1 Then ' some text past the m_sEnterDate
                                        ' Same rule for the day: a nonzero single digit is padded
                                        ' and the caret jumps on; a lone 0 beeps.
                                        If Text.Substring(Me.SelectionStart - 1, 1) > "0" Then
                                            Text = Text.Remove(Me.SelectionStart - 1, 2).Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                            e.KeyChar = Chr(0)
                                            e.Handled = True
                                            SelectionStart = curloc + 2
                                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                            End If
                                            Exit Sub
                                        Else
                                            e.KeyChar = Chr(0)
                                            e.Handled = True
                                            SelectionStart = curloc
                                            Ping()
                                            Exit Sub
                                        End If
                                    Else
                                        Text = Text.Remove(Me.SelectionStart - 1, 2).Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                        e.KeyChar = Chr(0)
                                        e.Handled = True
                                        SelectionStart = curloc + 2
                                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                        End If
                                        Exit Sub
                                    End If
                                Else
                                    ' Any other part whose last position precedes a separator gets
                                    ' the same padding.
                                    Text = Text.Remove(Me.SelectionStart - 1, 2).Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                    e.KeyChar = Chr(0)
                                    e.Handled = True
                                    SelectionStart = curloc + 2
                                    If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    End If
                                    Exit Sub
                                End If
                            ElseIf SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) Or
                                    (Me.SelectionStart >= CurrentMonthPart(1) + 1 And Me.SelectionStart <= CurrentMonthPart(2)) Then
                                ' in day or month
                                Text = Text.Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                e.KeyChar = Chr(0)
                                e.Handled = True
                                SelectionStart = curloc + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                                Exit Sub
                            ElseIf SelectionStart >= CurrentYearPart(1) + 1 And SelectionStart <= CurrentYearPart(2) + 1 Then
                                ' if in yy then
                                Dim YearString As String = ""
                                If Text.Length - CurrentYearPart(1) > 0 Then
                                    If SelectionStart > Text.Length Then
                                        YearString = Text.Substring(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Trim
                                    Else
                                        YearString = Text.Substring(CurrentYearPart(1), Me.SelectionStart - CurrentYearPart(1)).Trim
                                    End If
                                End If
                                ' Nothing typed in the year yet, so the separator is swallowed.
                                If YearString.Length = 0 Then
                                    e.KeyChar = Chr(0)
                                    e.Handled = True
                                    Exit Sub
                                ElseIf YearString.Contains(" ") Then
                                    YearString = Today.Year
                                ElseIf Int32.Parse(YearString) <= m_mtbHigh2DigitYear Then
                                    YearString = m_mtbHigh2DigitCentury + Int32.Parse(YearString)
                                ElseIf Int32.Parse(YearString) < 100 Then
                                    YearString = m_mtbHigh2DigitCentury - 100 + Int32.Parse(YearString)
                                End If
                                ' Compared as text, which orders four-digit years correctly; the
                                ' year is pulled into the picker's year range.
                                If YearString < m_DTP.MinDate.Year.ToString Then
                                    YearString = m_DTP.MinDate.Year.ToString
                                ElseIf YearString > m_DTP.MaxDate.Year.ToString Then
                                    YearString = m_DTP.MaxDate.Year.ToString
                                End If
                                If Text.Length - CurrentYearPart(1) = 0 Then
                                    Text = Text.Insert(CurrentYearPart(1), YearString.ToString)
                                    ' After the year is written the caret goes to the start with
                                    ' two characters selected, ready to overwrite the first part.
                                    SelectionStart = 0
                                    SelectionLength = 2
                                ElseIf Text.Length - CurrentYearPart(2) > 0 Then
                                    Text = Text.Remove(CurrentYearPart(1), CurrentYearPart(2) - CurrentYearPart(1) + 1).Insert(CurrentYearPart(1), YearString)
                                    SelectionStart = CurrentYearPart(2) + 2
                                    SelectionLength = 2
                                Else
                                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), YearString)
                                    SelectionStart = 0
                                    SelectionLength = 2
                                End If
                            Else
                                ' The separator is swallowed: Handled stops the box from inserting
                                ' anything.
                                e.KeyChar = Convert.ToChar(Keys.Space)
                                e.Handled = True
                            End If
                        Else
                            ' Caret at the end of the text inside a day or month whose first digit
                            ' is nonzero: the part is padded, then the caret returns to the start
                            ' with the first part selected.
                            If SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) And Text.Substring(CurrentDayPart(1), 1) > "0" Or
                            SelectionStart >= CurrentMonthPart(1) + 1 And SelectionStart <= CurrentMonthPart(2) And Text.Substring(CurrentMonthPart(1), 1) > "0" Then
                                Text = Text.Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                                e.KeyChar = Chr(0)
                                e.Handled = True
                                SelectionStart = curloc + 2
                                If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                End If
                                SelectionStart = 0
                                If CurrentYearPart(1) = 0 Then
                                    SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                Else
                                    SelectionLength = 2
                                End If
                                Exit Sub
                            End If
                            ' At the end of the text inside the year: the year is expanded and
                            ' clamped as above, then the first two characters are selected.
                            If SelectionStart >= CurrentYearPart(1) + 1 And SelectionStart <= CurrentYearPart(2) + 1 Then
                                ' if in yy then
                                Dim YearString As String = ""
                                If Text.Length - CurrentYearPart(1) > 0 Then
                                    If SelectionStart > Text.Length Then
                                        YearString = Text.Substring(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Trim
                                    Else
                                        YearString = Text.Substring(CurrentYearPart(1), Me.SelectionStart - CurrentYearPart(1)).Trim
                                    End If
                                End If
                                If YearString.Length = 0 Then
                                    e.KeyChar = Chr(0)
                                    e.Handled = True
                                    Exit Sub
                                ElseIf YearString.Contains(" ") Then
                                    YearString = Today.Year
                                ElseIf Int32.Parse(YearString) <= m_mtbHigh2DigitYear Then
                                    YearString = m_mtbHigh2DigitCentury + Int32.Parse(YearString)
                                ElseIf Int32.Parse(YearString) < 100 Then
                                    YearString = m_mtbHigh2DigitCentury - 100 + Int32.Parse(YearString)
                                End If
                                If YearString < m_DTP.MinDate.Year Then
                                    YearString = m_DTP.MinDate.Year.ToString
                                ElseIf YearString > m_DTP.MaxDate.Year Then
                                    YearString = m_DTP.MaxDate.Year.ToString
                                End If
                                If Text.Length - CurrentYearPart(1) = 0 Then
                                    Text = Text.Insert(CurrentYearPart(1), YearString.ToString)
                                Else
                                    Text = Text.Remove(CurrentYearPart(1), Text.Length - CurrentYearPart(1)).Insert(CurrentYearPart(1), YearString)
                                End If
                                SelectionStart = 0
                                SelectionLength = 2
                            ElseIf SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) And Text.Substring(CurrentDayPart(1), 1) <= "0" Or
                            SelectionStart >= CurrentMonthPart(1) + 1 And SelectionStart <= CurrentMonthPart(2) And Text.Substring(CurrentMonthPart(1), 1) <= "0" Then
                                e.KeyChar = Chr(0)
                                e.Handled = True
                            Else
                                ' Text.Length - Me.SelectionStart = 0
                                If Me.SelectionStart = m_DTP.Mask.Length Then
                                    SelectionStart = 0
                                    If CurrentYearPart(1) = 0 Then
                                        SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                                    Else
                                        SelectionLength = 2
                                    End If
                                    e.KeyChar = Chr(0)
                                    e.Handled = True
                                    Exit Sub
                                End If
                                e.KeyChar = Convert.ToChar(Keys.Space)
                                e.Handled = True
                            End If
                        End If
                    Else
                        ' Caret next to a separator: the separator is accepted only if the text
                        ' already forms a date. A valid date with the caret in the year selects
                        ' the whole year.
                        Dim Validated As Boolean = ue.Validate(Text)
                        If Not Validated Then
                            e.KeyChar = Chr(0)
                            e.Handled = True
                        Else
                            If Me.SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionStart = CurrentYearPart(1)
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                        End If
                    End If
                Else
                    ' Caret at the very start: an invalid date beeps.
                    Dim Validated As Boolean = ue.Validate(Text)
                    If Not Validated Then
                        e.Handled = True
                        Ping()
                    Else
                        ' A separator after a single character sitting before a separator skips to
                        ' the next part.
                        If Me.SelectionStart = 1 And ue.GetLocType(Text, Me.SelectionStart + 1) = ue.m_ueDateSeperator Then
                            e.KeyChar = Convert.ToChar(Keys.Space)
                            e.Handled = True
                            Me.SelectionStart = Me.SelectionStart + 2
                            If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                                SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                            End If
                            Exit Sub
                        End If
                        ' A separator as the very first character is refused with a beep.
                        If Me.SelectionStart = 0 Then
                            e.KeyChar = Chr(0)
                            e.Handled = True
                            Ping()
                            Exit Sub
                        Else
                            e.KeyChar = Convert.ToChar(Keys.Space)
                            e.Handled = True
                        End If
                    End If
                End If
            ElseIf e.KeyChar = " " Then
                ' A space is treated as an erase key that never touches separators.
                m_ScrollHoldDay = 0
                If ue.GetLocType(Text, Me.SelectionStart) <> ue.m_ueDateSeperator And Me.SelectionLength <= 1 Then
                    ' Space on the second position of a day or month with a nonzero first digit
                    ' pads that digit, like a separator does.
                    If SelectionStart >= CurrentDayPart(1) + 1 And SelectionStart <= CurrentDayPart(2) And Text.Substring(CurrentDayPart(1), 1) > "0" Or
                                SelectionStart >= CurrentMonthPart(1) + 1 And SelectionStart <= CurrentMonthPart(2) And Text.Substring(CurrentMonthPart(1), 1) > "0" Then
                        Text = Text.Remove(Me.SelectionStart - 1, 2).Insert(Me.SelectionStart - 1, "0" & Text.Substring(Me.SelectionStart - 1, 1))
                        e.KeyChar = Chr(0)
                        e.Handled = True
                        Me.SelectionStart = curloc + 2
                        If SelectionStart >= CurrentYearPart(1) - 1 And SelectionStart < CurrentYearPart(2) Then
                            SelectionLength = CurrentYearPart(2) - CurrentYearPart(1) + 1
                        End If
                        Exit Sub
                    Else
                        ' Otherwise the space is swallowed.
                        e.KeyChar = Convert.ToChar(Keys.Space)
                        e.Handled = True
                    End If
                Else
                    ' A space over a multi-character selection blanks all selected non-separator
                    ' characters and puts the caret one past the start.
                    If ue.GetLocType(Text, Me.SelectionStart) <> ue.m_ueDateSeperator Then
                        Dim Text1Char As Integer = SelectionStart
                        Dim Text2Char As Integer
                        If SelectionStart + SelectionLength > Text.Length Then
                            ' Shortens the range end to the text length when the selection runs
                            ' past the text.
                            Text2Char = (SelectionStart + SelectionLength) - ((SelectionStart + SelectionLength) - Text.Length)
                        Else
                            Text2Char = SelectionStart + SelectionLength
                        End If
                        Dim SelText() As Char = Text.ToCharArray
                        For i As Integer = Text1Char To Text2Char - 1
                            If Not ue.GetLocType(i) = ue.m_ueDateSeperator Then ' if in Seperator location then do not delete
                                SelText(i) = " "c
                            End If
                        Next
                        Text = New String(SelText)
                        Me.SelectionStart = Text1Char + 1
                        SelectionLength = 0
                        e.Handled = True
                        Exit Sub
                    Else
                        ' Caret on a separator: the space is swallowed and the caret steps past
                        ' the separator before blanking.
                        e.KeyChar = Chr(0)
                        e.Handled = True
                        Me.SelectionStart = Me.SelectionStart + 1
                        Dim TextBoxLeftSelection As Integer = Me.SelectionStart
                        Dim TextBoxRightSelection As Integer = Me.SelectionStart + Me.SelectionLength
                        Dim SelText() As Char = Text.ToCharArray
                        ' At the end of the text there is nothing left to blank.
                        If TextBoxLeftSelection = Text.Length Then
                            Me.SelectionStart = TextBoxLeftSelection + 1
                            SelectionLength = 0
                            e.Handled = True
                            Exit Sub
                        End If
                        If SelectionLength > 0 Then
                            For i As Integer = TextBoxLeftSelection To TextBoxRightSelection - 1
                                If Not ue.GetLocType(i) = ue.m_ueDateSeperator Then ' if in Seperator location then do not delete
                                    SelText(i) = " "c
                                End If
                            Next
                            Text = New String(SelText)
                            Me.SelectionStart = TextBoxLeftSelection + 1
                            SelectionLength = 0
                            e.Handled = True
                            Exit Sub
                        Else
                            ' Blanks the character after a separator, or the character at the
                            ' caret, moving the caret one past it.
                            If ue.GetLocType(TextBoxLeftSelection) = ue.m_ueDateSeperator And Text.Length > TextBoxLeftSelection + 1 Then
                                Text = Text.Remove(TextBoxLeftSelection + 1, 1).Insert(TextBoxLeftSelection + 1, Space(1))
                                Me.SelectionStart = TextBoxLeftSelection + 2
                                e.Handled = True
                                Exit Sub
                            ElseIf Not ue.GetLocType(TextBoxLeftSelection) = ue.m_ueDateSeperator And Text.Length > TextBoxLeftSelection Then
                                Text = Text.Remove(TextBoxLeftSelection, 1).Insert(TextBoxLeftSelection, Space(1))
                                Me.SelectionStart = TextBoxLeftSelection + 1
                                e.Handled = True
                                Exit Sub
                            Else
                                ' Nothing could be blanked, so the text is only checked and a beep
                                ' signals an invalid date.
                                Dim Validated As Boolean = ue.Validate(Text)
                                If Not Validated Then
                                    e.Handled = True
                                    Ping()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Passes the event on; keys marked Handled are not inserted by the box.
            MyBase.OnKeyPress(e)
        End Sub

#End Region

        ''' <summary>
        ''' Intercepts paste so only text that forms a date is accepted. A valid paste is performed
        ''' by PasteClipboardText and an invalid one just beeps; in both cases the message never
        ''' reaches the base control, so its own paste does not run.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)

            If m.Msg = WM_PASTE AndAlso Clipboard.ContainsText Then
                Dim Validated As Boolean = ValidatePastedText()
                If Validated Then
                    PasteClipboardText()
                Else
                    Ping()
                End If
            Else
                ' All other messages, and pastes without text on the clipboard, go through
                ' normally.
                MyBase.WndProc(m)
            End If
        End Sub

#Region "Mouse Interaction"

        ''' <summary>
        ''' Wheel movement away from the user steps the part under the caret up; any other delta
        ''' steps it down.
        ''' </summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            If e.Delta > 0 Then
                DatePartUp()
            Else
                DatePartDown()
            End If
            MyBase.OnMouseWheel(e)
        End Sub

        ''' <summary>
        ''' A click selects the whole part around the end of the current selection, so the next
        ''' digit or arrow key works on that part. When everything is already selected the selection
        ''' is left as it is.
        ''' </summary>
        Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)

            Dim CurrentMonthPart() As Integer = ue.ReturnPartNos("M"c)
            Dim CurrentDayPart() As Integer = ue.ReturnPartNos("d"c)
            Dim CurrentYearPart() As Integer = ue.ReturnPartNos("y"c)

            If Not SelectionLength >= Text.Length Then
                ' The month is tested first, so a position on the boundary after the month (its
                ' last index plus one) selects the month. In "MM/dd/yyyy", clicking at 4 selects
                ' the day at 3 to 4.
                If SelectionStart + SelectionLength >= CurrentMonthPart(1) And SelectionStart + SelectionLength <= CurrentMonthPart(2) + 1 Then
                    SelectionStart = CurrentMonthPart(1)
                    SelectionLength = CurrentMonthPart(2) + 1 - CurrentMonthPart(1)
                ElseIf SelectionStart + SelectionLength >= CurrentDayPart(1) And SelectionStart + SelectionLength <= CurrentDayPart(2) + 1 Then
                    ' Clicking the day ends any held day from earlier stepping.
                    m_ScrollHoldDay = 0
                    SelectionStart = CurrentDayPart(1)
                    SelectionLength = CurrentDayPart(2) + 1 - CurrentDayPart(1)
                ElseIf SelectionStart + SelectionLength >= CurrentYearPart(1) And SelectionStart + SelectionLength <= CurrentYearPart(2) + 1 Then
                    SelectionStart = CurrentYearPart(1)
                    SelectionLength = CurrentYearPart(2) + 1 - CurrentYearPart(1)
                End If
            End If
            MyBase.OnMouseClick(e)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Delegate the picker's Value setter uses to queue its own DelegateMethod. The text box
    ''' declares an identically shaped delegate of its own.
    ''' </summary>
    Public Delegate Sub MyDelegate(myControl As Label, myArg2 As String)

End Class
