Imports System.ComponentModel
Imports System.Globalization
Imports Xunit

Public Class NumberBoxTests

    ''' <summary>A focused box in a shown form, with the invalid-input sound off.</summary>
    Private Shared Function Focused(ByVal box As NumberBox) As TestForm
        ' Refused keys would otherwise sound a beep during the tests.
        box.BeepOnInvalidInput = False
        Dim form As New TestForm(box)
        ' The box is focused after the form is shown, because typed messages, leaving and the
        ' blank and range rules all depend on its having the focus.
        box.Focus()
        Return form
    End Function

    <Fact>
    Public Sub ARefusedKeyRaisesInvalidKeyAndLeavesTheText()
        Dim box As New NumberBox
        Using Focused(box)
            Dim refused As InvalidKeyEventArgs = Nothing
            AddHandler box.InvalidKey, Sub(sender, e) refused = e
            Keyboard.Type(box, "12x")
            Assert.Equal("12", box.Text)
            Assert.Equal(12D, box.Value)
            ' ProposedText is the text the key would have produced, which the box refuses while
            ' keeping 12.
            Assert.Equal("12x", refused.ProposedText)
        End Using
    End Sub

    <Fact>
    Public Sub ARefusedPasteRaisesInvalidPasteAndAnAcceptedOneIsInserted()
        Dim box As New NumberBox
        Using Focused(box)
            Dim refused As InvalidPasteEventArgs = Nothing
            AddHandler box.InvalidPaste, Sub(sender, e) refused = e
            Keyboard.Type(box, "12")
            Keyboard.Paste(box, "abc")
            Assert.Equal("12", box.Text)
            Assert.Equal("12abc", refused.ProposedText)
            Keyboard.Paste(box, "34")
            ' The accepted paste goes in at the caret after 12, giving 1234.
            Assert.Equal("1234", box.Text)
            Assert.Equal(1234D, box.Value)
        End Using
    End Sub

    <Fact>
    Public Sub DecimalsAndNegativesAreTypedOnlyWhereAllowed()
        ' en-US fixes the period as the decimal separator, whatever the machine's culture.
        Dim plain As New NumberBox With {.FormatProvider = New CultureInfo("en-US").NumberFormat}
        Using Focused(plain)
            Keyboard.Type(plain, "-1.5")
            Assert.Equal(-1.5D, plain.Value)
        End Using
        Dim whole As New NumberBox With {.FormatProvider = New CultureInfo("en-US").NumberFormat, .AllowDecimal = False}
        Using Focused(whole)
            Keyboard.Type(whole, "1.5")
            ' With decimals off, the period is dropped and only the digits 1 and 5 remain.
            Assert.Equal("15", whole.Text)
        End Using
        ' A Minimum of zero or more turns negatives off.
        Dim positive As New NumberBox With {.FormatProvider = New CultureInfo("en-US").NumberFormat, .Minimum = 0D}
        Using Focused(positive)
            Keyboard.Type(positive, "-3")
            Assert.Equal("3", positive.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LeavingTheBoxShowsTheValueInItsFormatAndProvider()
        Dim box As New NumberBox With {.FormatProvider = New CultureInfo("de-DE").NumberFormat, .Format = "#,##0.00"}
        Using form As TestForm = Focused(box)
            ' Under de-DE, a comma is the decimal separator, and on leaving, the #,##0.00 format
            ' adds the period as a thousands separator and two decimals.
            Keyboard.Type(box, "1234,5")
            form.LeaveControl()
            Assert.Equal("1.234,50", box.Text)
            Assert.Equal(1234.5D, box.NullableValue)
        End Using
    End Sub

    <Fact>
    Public Sub ABlankIsKeptRefusedOrConvertedByTheBlankMode()
        Dim accepting As New NumberBox
        Using form As TestForm = Focused(accepting)
            ' In the default Accept mode, an empty box can be left and its value is Nothing.
            form.LeaveControl()
            Assert.False(accepting.Focused)
            Assert.Null(accepting.NullableValue)
        End Using
        ' Outside Accept an empty box shows 0 until the user clears it.
        Dim rejecting As New NumberBox With {.BlankMode = NumberBox.BlankModes.Reject}
        Using form As TestForm = Focused(rejecting)
            Dim rejected As Boolean = False
            AddHandler rejecting.BlankRejected, Sub(sender, e) rejected = True
            rejecting.SelectAll()
            ' Selecting all text before the backspace leaves the box empty.
            Keyboard.Type(rejecting, vbBack)
            form.LeaveControl()
            ' A rejected blank keeps the focus in the box and raises BlankRejected.
            Assert.True(rejecting.Focused)
            Assert.True(rejected)
        End Using
        Dim converting As New NumberBox With {.BlankMode = NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd, .Minimum = 5D}
        Using form As TestForm = Focused(converting)
            converting.SelectAll()
            Keyboard.Type(converting, vbBack)
            ' A new Format shows the emptied box again.
            converting.Format = "0.0"
            form.LeaveControl()
            ' The blank becomes the nearest range end, 5, because 0 lies below the Minimum of 5.
            Assert.Equal(5D, converting.NullableValue)
        End Using
    End Sub

    <Fact>
    Public Sub ALoneSeparatorIsRefusedOrConvertedAsABlankWhenLeft()
        Dim box As New NumberBox With {.FormatProvider = New CultureInfo("en-US").NumberFormat, .BlankMode = NumberBox.BlankModes.ConvertToZeroOrNearestRangeEnd}
        Using form As TestForm = Focused(box)
            box.SelectAll()
            Keyboard.Type(box, ".")
            form.LeaveControl()
            ' A lone decimal separator has no digits, so it is handled as a blank and converted to
            ' 0.
            Assert.Equal(0D, box.NullableValue)
        End Using
        Dim rejecting As New NumberBox With {.FormatProvider = New CultureInfo("en-US").NumberFormat, .BlankMode = NumberBox.BlankModes.Reject}
        Using form As TestForm = Focused(rejecting)
            Dim rejected As Boolean = False
            AddHandler rejecting.BlankRejected, Sub(sender, e) rejected = True
            rejecting.SelectAll()
            Keyboard.Type(rejecting, ".")
            form.LeaveControl()
            Assert.True(rejecting.Focused)
            Assert.True(rejected)
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryOutOfRangeIsRejectedOrConvertedByTheInputMode()
        Dim rejecting As New NumberBox With {.Maximum = 10D, .InputOutOfRangeMode = NumberBox.OutOfRangeModes.Reject}
        Using form As TestForm = Focused(rejecting)
            Keyboard.Type(rejecting, "12")
            form.LeaveControl()
            ' 12 exceeds the Maximum of 10, so in Reject mode the focus is not allowed to leave.
            Assert.True(rejecting.Focused)
        End Using
        Dim converting As New NumberBox With {.Maximum = 10D, .InputOutOfRangeMode = NumberBox.OutOfRangeModes.ConvertToNearestRangeEnd}
        Using form As TestForm = Focused(converting)
            Dim converted As OutOfRangeConvertedEventArgs = Nothing
            AddHandler converting.OutOfRangeConverted, Sub(sender, e) converted = e
            Keyboard.Type(converting, "12")
            form.LeaveControl()
            Assert.Equal(10D, converting.Value)
            ' The converted value is clamped to 10, and the event reports the 12 that was typed.
            Assert.Equal(12D, converted.OutOfRangeValue)
            Assert.Equal("10", converting.Text)
        End Using
        ' The designer keeps a mode that differs from the default.
        Assert.True(TypeDescriptor.GetProperties(converting)("InputOutOfRangeMode").ShouldSerializeValue(converting))
    End Sub

    <Fact>
    Public Sub ARangeEndSetPastTheOtherMovesItAndTheValueThere()
        ' The initializer sets Maximum and the value before the mode. The mode then governs the
        ' later Minimum assignment, which is past the Maximum.
        Dim converting As New NumberBox With {.Maximum = 10D, .NullableValue = 5D, .PropSetOutOfRangeMode = NumberBox.OutOfRangeModes.ConvertToNearestRangeEnd}
        converting.Minimum = 20D
        Assert.Equal(20D, converting.Maximum)
        ' Setting Minimum to 20 above the Maximum of 10 raises the Maximum to 20, and the value 5,
        ' now below the range, moves to 20.
        Assert.Equal(20D, converting.NullableValue)
        Assert.Equal(20D, converting.Value)
        Assert.True(TypeDescriptor.GetProperties(converting)("PropSetOutOfRangeMode").ShouldSerializeValue(converting))
    End Sub

End Class
