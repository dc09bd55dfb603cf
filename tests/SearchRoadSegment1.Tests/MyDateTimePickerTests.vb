Imports System.Globalization
Imports System.Windows.Forms
Imports Xunit

''' <summary>The picker under the invariant culture, whose short date pattern is MM/dd/yyyy.</summary>
Public Class MyDateTimePickerTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the body of New, so this holds the culture in force before the
    ''' test switches to the invariant one.
    ''' </summary>
    Private ReadOnly m_Culture As CultureInfo = CultureInfo.CurrentCulture

    Public Sub New()
        ' xUnit builds a new instance for each test and disposes it afterward, so every test runs
        ' under the invariant culture and the old culture is restored each time.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CultureInfo.CurrentCulture = m_Culture
    End Sub

    ''' <summary>The masked box that takes the picker's typing, focused in a shown form.</summary>
    Private Shared Function MaskedBox(ByVal picker As MyDateTimePicker) As MyDateTimePicker.DateTimePickerMaskedTextBox
        ' The masked box is the first child of the picker's first child, and the cast fails if
        ' that nesting changes.
        Dim box As MyDateTimePicker.DateTimePickerMaskedTextBox = CType(picker.Controls(0).Controls(0), MyDateTimePicker.DateTimePickerMaskedTextBox)
        box.Focus()
        Return box
    End Function

    ''' <summary>Types the keys into a new picker, leaves it and returns its value.</summary>
    Private Shared Function Typed(ByVal picker As MyDateTimePicker, ByVal keys As String) As Date
        Using form As New TestForm(picker)
            Keyboard.Type(MaskedBox(picker), keys)
            ' Moving the focus away is what commits the typed text to Value.
            form.LeaveControl()
            Return picker.Value
        End Using
    End Function

    <Fact>
    Public Sub ADateTypedIntoTheMaskOfTheRegionOrOfMaskBecomesTheValue()
        Assert.Equal(New Date(2024, 4, 5), Typed(New MyDateTimePicker, "04052024"))
        ' With the dd.MM.yyyy mask, the day is typed first, so 05042024 gives the same date as
        ' 04052024 under MM/dd/yyyy.
        Assert.Equal(New Date(2024, 4, 5), Typed(New MyDateTimePicker With {.Mask = "dd.MM.yyyy"}, "05042024"))
    End Sub

    <Fact>
    Public Sub ADateCommittedWithEnterStaysInTheBoxAndTheValue()
        Dim picker As New MyDateTimePicker
        Using form As New TestForm(picker)
            Dim box As MaskedTextBox = MaskedBox(picker)
            Keyboard.Type(box, "04052024")
            Keyboard.Press(box, Keys.Return)
            ' Pressing Enter commits the date but leaves the formatted text in the box, and
            ' refocusing the box shows that same text again.
            Assert.Equal("04/05/2024", box.Text)
            form.LeaveControl()
            Assert.Equal(New Date(2024, 4, 5), picker.Value)
            Assert.Equal(picker.Text, box.Text)
            box.Focus()
            Assert.Equal("04/05/2024", box.Text)
            form.LeaveControl()
            Assert.Equal(New Date(2024, 4, 5), picker.Value)
        End Using
    End Sub

    <Fact>
    Public Sub TwoDigitYearsFallInTheCenturyOfTheHighestTwoDigitYear()
        ' With the default settings, 30 lands in 2030 and 31 a century earlier. With the highest
        ' year set to 2150, 31 lands in 2131.
        Assert.Equal(2030, Typed(New MyDateTimePicker, "040530").Year)
        Assert.Equal(1931, Typed(New MyDateTimePicker, "040531").Year)
        Assert.Equal(2131, Typed(New MyDateTimePicker With {.High2DigitCentury = 2100, .High2DigitYear = 50}, "040531").Year)
    End Sub

    <Fact>
    Public Sub AClearedPickerIsBlankWhileNullsAreAllowed()
        ' Short: Mono's DateTimePicker parses the Text that AllowNull sets with the Format's pattern.
        Dim picker As New MyDateTimePicker With {.Format = DateTimePickerFormat.Short}
        Using form As New TestForm(picker)
            Dim box As Control = MaskedBox(picker)
            Keyboard.Type(box, "04052024")
            Keyboard.Press(box, Keys.Delete)
            form.LeaveControl()
            ' Delete blanks the box, so leaving it gives MinValue and empty text. Turning
            ' AllowNull off then replaces the blank with today's date.
            Assert.Equal(Date.MinValue, picker.Value)
            Assert.Equal("", picker.Text)
            picker.AllowNull = False
            Assert.Equal(Date.Today, picker.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ARefusedPasteRaisesInvalidPasteAndLeavesTheText()
        Dim picker As New MyDateTimePicker
        Using form As New TestForm(picker)
            Dim box As MyDateTimePicker.DateTimePickerMaskedTextBox = MaskedBox(picker)
            Dim refused As InvalidPasteEventArgs = Nothing
            AddHandler box.InvalidPaste, Sub(sender, e) refused = e
            Keyboard.Type(box, "04052024")
            Keyboard.Paste(box, "not a date")
            ' The refused paste still raises InvalidPaste, and the typed date stays in the box.
            Assert.Equal("04/05/2024", box.Text)
            Assert.NotNull(refused)
        End Using
    End Sub

    <Fact>
    Public Sub TheUpKeyStepsTheDatePartAtTheCaret()
        Dim picker As New MyDateTimePicker
        Using form As New TestForm(picker)
            Dim box As MaskedTextBox = MaskedBox(picker)
            Keyboard.Type(box, "04052024")
            ' Index 4 falls in the day part of MM/dd/yyyy, so Up turns 05 into 06. Index 1 is in
            ' the month part, which then steps 04 to 05, giving 05/06/2024.
            box.SelectionStart = 4
            Keyboard.Press(box, Keys.Up)
            Assert.Equal("04/06/2024", box.Text)
            box.SelectionStart = 1
            Keyboard.Press(box, Keys.Up)
            form.LeaveControl()
            Assert.Equal(New Date(2024, 5, 6), picker.Value)
        End Using
        ' A day past the end of a leap February is cut to 29 before it steps.
        Dim leap As New MyDateTimePicker
        Using form As New TestForm(leap)
            Dim box As MaskedTextBox = MaskedBox(leap)
            Keyboard.Type(box, "01302024")
            box.SelectionStart = 0
            Keyboard.Type(box, "02")
            ' Typing the month over 01 leaves an impossible 02/30 in the box, because the mask
            ' does not check days.
            Assert.Equal("02/30/2024", box.Text)
            box.SelectionStart = 4
            Keyboard.Press(box, Keys.Up)
            ' Day 30 is cut to 29 for February 2024, and stepping up from the last day wraps the
            ' day to 01 while the month stays the same.
            Assert.Equal("02/01/2024", box.Text)
        End Using
    End Sub

End Class
