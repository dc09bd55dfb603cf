' Extends the Windows Forms text box into a numeric entry box that keeps a nullable decimal
' (NullableValue) and a plain decimal (Value, with blank held as 0) in step with its text.
' Keystrokes and pastes are filtered by building the text they would produce and accepting it only
' if it parses as a number, currency or percent in the provider's patterns, or is a partial form
' such as a lone sign. Property setters store the value, set the nullableValueSet or valueSet flag
' and call DisplayNumber. The resulting text change lets OnTextChanged raise the change events and
' clear the flag, and ValueUnsets does the same when the text does not change. On entry the raw
' number is shown; OnValidating applies BlankMode and InputOutOfRangeMode and may cancel, and
' OnValidated redisplays with Format while allowFormattingWhenFocused is briefly set.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms

<DefaultProperty("NullableValue"), _
DefaultEvent("NullableValueChanged"), _
ToolboxBitmap(GetType(System.Windows.Forms.TextBox))> _
Partial Public Class NumberBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Windows message sent to a control when text is pasted; WndProc intercepts it so the
    ''' clipboard text can be checked before it reaches the base text box.
    ''' </summary>
    Private Const WM_PASTE As Integer = &H302
    ''' <summary>
    ''' Backing field for AllowDecimal. Besides its own setter, the Minimum setter turns it back on
    ''' directly when a fractional minimum arrives while decimals are off.
    ''' </summary>
    Private _allowDecimal As Boolean = True
    ''' <summary>
    ''' True only while OnValidated redisplays the value. During that window the NullableValue and
    ''' Value setters skip their PropSetOutOfRangeMode checks, DisplayNumber clamps under
    ''' InputOutOfRangeMode instead, and OnTextChanged rebuilds the text from _value using Format.
    ''' </summary>
    Private allowFormattingWhenFocused As Boolean = False
    ''' <summary>
    ''' Has no public setter: the Minimum setter turns it on for a negative minimum and off for a
    ''' minimum of zero or more, and the Maximum setter turns it on for a negative maximum.
    ''' GetNumberStyles, ValidateNumber and the special-case list all read it.
    ''' </summary>
    Private _allowNegative As Boolean = True
    Private _beepOnInvalidInput As Boolean = True
    ''' <summary>
    ''' These two flags decide whether a rejected keystroke raises InvalidKey and a rejected paste
    ''' raises InvalidPaste; the beep is governed separately by _beepOnInvalidInput.
    ''' </summary>
    Private _sendEventOnInvalidKey As Boolean = True
    Private _sendEventOnInvalidPaste As Boolean = True
    ''' <summary>
    ''' Accept lets the control stay blank with NullableValue Nothing; the other modes are applied
    ''' when validating and by the BlankMode, Minimum and Maximum setters.
    ''' </summary>
    Private _blankMode As BlankModes = BlankModes.Accept
    ''' <summary>
    ''' The Description attributes give readable names for each mode. ConvertToZeroOrNearestRangeEnd
    ''' turns a blank into 0, or into Minimum when the whole range is above zero, or into Maximum
    ''' when the whole range is below zero.
    ''' </summary>
    Public Enum BlankModes
        <Description("Accept")> Accept
        <Description("Convert to Zero or Nearest Range End")> ConvertToZeroOrNearestRangeEnd
        <Description("Reject")> Reject
    End Enum
    ''' <summary>
    ''' Default range ends of plus and minus 7.9E+28, which lie just inside the range Decimal can
    ''' hold. The Minimum and Maximum setters keep Minimum not above Maximum by moving the other end
    ''' when needed.
    ''' </summary>
    Private _minimum As Decimal = -79000000000000000000000000000D
    Private _maximum As Decimal = 79000000000000000000000000000D
    ''' <summary>
    ''' Applied to values the user typed: in OnValidating, and in DisplayNumber while
    ''' allowFormattingWhenFocused is set.
    ''' </summary>
    Private _InputOutOfRangeMode As OutOfRangeModes = OutOfRangeModes.Accept
    ''' <summary>
    ''' Applied to values set through code: the NullableValue, Value, AllowDecimal, Minimum and
    ''' Maximum setters, and the DisplayNumber clamp outside validation.
    ''' </summary>
    Private _PropSetOutOfRangeMode As OutOfRangeModes = OutOfRangeModes.Accept

    'enumeration to specify the mode when the system gets an out of range entry
    Public Enum OutOfRangeModes
        ''' <summary>
        ''' Accept keeps an out-of-range value as is; ConvertToNearestRangeEnd moves it to the
        ''' nearer end, so with a range of 10..100 a value of 150 becomes 100; Reject refuses it and
        ''' raises OutOfRangeRejected.
        ''' </summary>
        <Description("Accept")> Accept
        <Description("Convert to Nearest Range End")> ConvertToNearestRangeEnd
        <Description("Reject")> Reject
    End Enum
    ''' <summary>
    ''' Format string passed to Decimal.ToString when formatting is applied, which is while
    ''' unfocused; an empty string gives the general format, the same text as the raw display shown
    ''' on entry.
    ''' </summary>
    Private _format As String = ""
    ''' <summary>
    ''' Nothing means GetFormatProvider falls back to the current culture. When AllowDecimal is off,
    ''' this same object has its NumberDecimalDigits, CurrencyDecimalDigits and PercentDecimalDigits
    ''' set to zero, so the caller's provider instance is changed in place.
    ''' </summary>
    Private _formatProvider As NumberFormatInfo = Nothing
    ''' <summary>
    ''' Digit counts saved from the provider before they are zeroed, written back when decimals are
    ''' allowed again; 2 is stored for each when there is no provider.
    ''' </summary>
    Private _numberDecimalDigits As Integer = 0
    Private _currencyDecimalDigits As Integer = 0
    Private _percentDecimalDigits As Integer = 0

    ' The related values of the Value property.
    Private _nullableValue As Nullable(Of Decimal)
    ''' <summary>
    ''' Set by a setter just before it changes the text, so that the next OnTextChanged raises
    ''' NullableValueChanged and keeps the stored value instead of re-parsing the text; cleared by
    ''' OnTextChanged or, when the text stays the same, by ValueUnsets.
    ''' </summary>
    Private nullableValueSet As Boolean = False
    ''' <summary>
    ''' Cleared by OnValidating when it cancels, so that returning focus to the control leaves the
    ''' rejected text in place for correction; OnEnter sets it back afterwards.
    ''' </summary>
    Private reformatOnEnter As Boolean = True
    ''' <summary>
    ''' Plain counterpart of _nullableValue; Nothing here is 0D, and a blank value is kept as 0.
    ''' </summary>
    Private _value As Decimal = Nothing
    ''' <summary>
    ''' Like nullableValueSet, but set by the Value setter; OnTextChanged then raises both
    ''' ValueChanged and NullableValueChanged.
    ''' </summary>
    Private valueSet As Boolean = False

    ' Additional fields.
    Private Touched As Boolean = False
    Private _directNullableValue As Nullable(Of Decimal)
    Private directNullableValueSet As Boolean = False
    Private ReadOnly numberNegativePatterns() As String = { _
        "(n)", "-n", "- n", "n-", "n -"}
    ''' <summary>
    ''' Templates indexed by the provider's CurrencyPositivePattern and CurrencyNegativePattern
    ''' numbers; n marks the number, and ValidateTextForCurrency compares the places of the symbol,
    ''' n and - in the template with their places in the typed text.
    ''' </summary>
    Private ReadOnly currencyPositivePatterns() As String = { _
        "$n", "n$", "$ n", "n $"}
    Private ReadOnly currencyNegativePatterns() As String = { _
        "($n)", "-$n", "$-n", "$n-", _
        "(n$)", "-n$", "n-$", "n$-", _
        "-n $", "-$ n", "n $-", "$ n-", _
        "$ -n", "n- $", "($ n)", "(n $)"}
    ''' <summary>
    ''' Templates indexed by PercentPositivePattern and PercentNegativePattern, used the same way by
    ''' ValidateTextForPercent.
    ''' </summary>
    Private ReadOnly percentPositivePatterns() As String = { _
        "n %", "n%", "%n", "% n"}
    Private ReadOnly percentNegativePatterns() As String = { _
        "-n %", "-n%", "-%n", "%-n", _
        "%n-", "n-%", "n%-", "-% n", _
        "n %-", "% n-", "% -n", "n- %"}

    ''' <summary>
    ''' Constructor for hosting in a container: runs the parameterless constructor, then registers
    ''' with the container so that disposing the container also disposes this control.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As IContainer)
        MyClass.New()

        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    <Category("Behavior"), _
    Description("Indicates whether a decimal point is permitted."), _
    DefaultValue(True)> _
    Public Property AllowDecimal() As Boolean
        Get
            Return _allowDecimal
        End Get
        Set(ByVal value As Boolean)
            ' Returning on an unchanged value keeps the rounding, the AllowDecimalChanged event
            ' and the redisplay below from running.
            If _allowDecimal = value Then
                Return
            End If
            ' The field is set first so that the rounding below and the Minimum and Maximum
            ' setters called later already see the new state.
            _allowDecimal = value

            If Not AllowDecimal Then
                ' Turning decimals off while the value has a fraction: the value is rounded with
                ' Decimal.Round, which sends halves to the even neighbour (2.5 to 2, 3.5 to 4),
                ' and compared with the rounded range ends. Under Reject an out-of-range result
                ' raises OutOfRangeRejected and puts _allowDecimal back, refusing the change;
                ' under ConvertToNearestRangeEnd it becomes the rounded end; otherwise the rounded
                ' value is kept. Example: value 9.7, Maximum 9.2, Reject: 10 exceeds 9, so
                ' decimals stay on.
                If Decimal.Round(_value) <> _value Then
                    If Decimal.Round(_value) < Decimal.Round(_minimum) And PropSetOutOfRangeMode = OutOfRangeModes.Reject Then
                        OnOutOfRangeRejected(EventArgs.Empty)
                        _allowDecimal = True
                    ElseIf Decimal.Round(_value) > Decimal.Round(_maximum) And PropSetOutOfRangeMode = OutOfRangeModes.Reject Then
                        OnOutOfRangeRejected(EventArgs.Empty)
                        _allowDecimal = True
                    ElseIf Decimal.Round(_value) < Decimal.Round(_minimum) And PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                        valueSet = True
                        Me.Value = Decimal.Round(_minimum)
                    ElseIf Decimal.Round(_value) > Decimal.Round(_maximum) And PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                        valueSet = True
                        Me.Value = Decimal.Round(_maximum)
                    Else
                        valueSet = True
                        Me.Value = Decimal.Round(Me.Value)
                    End If
                End If
            End If

            ' Ensure that all of the other values are appropriate.
            If AllowDecimal = value Then
                ' Reached only when the change stuck; after a Reject above, AllowDecimal no longer
                ' equals the requested value and none of the follow-up work runs.
                OnAllowDecimalChanged(EventArgs.Empty)

                If Not AllowDecimal Then
                    ' Turning decimals off: the provider's digit counts are saved and then zeroed
                    ' so formatted text shows no fractional digits; without a provider, 2 is saved
                    ' for all three.
                    If Not (_formatProvider Is Nothing) Then
                        ' Need to set it so that it is set for the displayText call
                        _numberDecimalDigits = _formatProvider.NumberDecimalDigits
                        _currencyDecimalDigits = _formatProvider.CurrencyDecimalDigits
                        _percentDecimalDigits = _formatProvider.PercentDecimalDigits
                        ' Set to temporally zero for no decimal display
                        _formatProvider.NumberDecimalDigits = 0
                        _formatProvider.CurrencyDecimalDigits = 0
                        _formatProvider.PercentDecimalDigits = 0
                    Else
                        ' Default number of decimal places when no format provider is set
                        _numberDecimalDigits = 2
                        _currencyDecimalDigits = 2
                        _percentDecimalDigits = 2
                    End If

                    ' Round the range ends to whole numbers.
                    Me.Minimum = Decimal.Round(_minimum)
                    ' Like the Minimum assignment before it, this goes through the setter so its
                    ' range and sign checks run; the rounded ends are whole, so neither setter
                    ' switches decimals back on.
                    Me.Maximum = Decimal.Round(_maximum)
                Else
                    ' When setting AllowDecimal = True - Need to restore the number of decimal places shown
                    If Not (_formatProvider Is Nothing) Then
                        ' Turning decimals back on restores the digit counts saved when they were
                        ' turned off or when the provider was assigned.
                        _formatProvider.NumberDecimalDigits = _numberDecimalDigits
                        _formatProvider.CurrencyDecimalDigits = _currencyDecimalDigits
                        _formatProvider.PercentDecimalDigits = _percentDecimalDigits
                    End If
                End If

                ' Keeps NullableValue equal to the rounded Value and flags it, so the redisplay
                ' below raises NullableValueChanged.
                If Not _allowDecimal AndAlso NullableValue IsNot Nothing AndAlso _nullableValue <> Me.Value Then
                    _nullableValue = Me.Value
                    nullableValueSet = True
                End If

                ' Update the text using the new property state.
                MyClass.DisplayNumber(NullableValue, Not Me.Focused)
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates whether a negative sign is permitted."), _
    DefaultValue(True)> _
    Public ReadOnly Property AllowNegative() As Boolean
        Get
            Return _allowNegative
        End Get
    End Property

    <Category("Behavior"), _
    Description("Indicates whether the control makes a sound when " & _
        "input is rejected."), DefaultValue(True)> _
    Public Property BeepOnInvalidInput() As Boolean
        Get
            Return _beepOnInvalidInput
        End Get
        Set(ByVal value As Boolean)
            ' Returns early on an unchanged value so the matching Changed event fires only on a
            ' real change; the other simple flag setters follow the same rule.
            If _beepOnInvalidInput = value Then
                Return
            End If
            _beepOnInvalidInput = value
            OnBeepOnInvalidInputChanged(EventArgs.Empty)
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates whether the control sends an event when pasted input is rejected."), _
    DefaultValue(True)> _
    Public Property SendEventOnInvalidKey() As Boolean
        Get
            Return _sendEventOnInvalidKey
        End Get
        Set(ByVal value As Boolean)
            If _sendEventOnInvalidKey = value Then
                Return
            End If
            _sendEventOnInvalidKey = value
            OnSendEventOnInvalidKeyChanged(EventArgs.Empty)
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates whether the control sends an event when pasted input is rejected."), _
    DefaultValue(True)> _
    Public Property SendEventOnInvalidPaste() As Boolean
        Get
            Return _sendEventOnInvalidPaste
        End Get
        Set(ByVal value As Boolean)
            If _sendEventOnInvalidPaste = value Then
                Return
            End If
            _sendEventOnInvalidPaste = value
            OnSendEventOnInvalidPasteChanged(EventArgs.Empty)
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates how blank text is treated."), _
    DefaultValue(BlankModes.Accept)> _
    Public Property BlankMode() As BlankModes
        Get
            Return _blankMode
        End Get
        Set(ByVal value As BlankModes)
            If _blankMode = value Then
                Return
            End If
            _blankMode = value
            OnBlankModeChanged(EventArgs.Empty)

            ' Change the display if necessary
            If Me.Text = String.Empty AndAlso Not Me.Focused Then
                ' A blank, unfocused box is filled at once under Reject as well as
                ' ConvertToZeroOrNearestRangeEnd, using the in-range value nearest zero: Minimum
                ' when it is above 0, Maximum when it is below 0, otherwise 0. Example: a range of
                ' 5..10 gives 5, with OutOfRangeConverted raised first. Assigning through
                ' NullableValue applies its validation and redisplays.
                If value <> BlankModes.Accept Then
                    If _minimum > 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        Me.NullableValue = _minimum
                    ElseIf _maximum < 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, Me.Maximum, _minimum, _maximum))
                        Me.NullableValue = _maximum
                    Else
                        OnBlankConverted(EventArgs.Empty)
                        Me.NullableValue = 0
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates the minimum value that is permitted."), _
    DefaultValue(-7.92E+28)> _
    Public Property Minimum() As Decimal
        Get
            Return _minimum
        End Get
        Set(ByVal value As Decimal)
            If _minimum = value Then
                Return
            End If
            ' Stored before the checks below so they compare against the new end.
            _minimum = value
            OnMinimumChanged(EventArgs.Empty)

            ' Make sure that all of the other values are appropriate.
            If Not Me.AllowDecimal And value <> Decimal.Round(value) Then
                ' A fractional minimum while decimals are off turns decimals back on: the saved
                ' digit counts go back into the provider and AllowDecimalChanged is raised.
                ' Example: Minimum 0.5 with AllowDecimal False leaves AllowDecimal True.
                If Not (_formatProvider Is Nothing) Then
                    ' Need to set it so that it is set for the displayText call
                    _formatProvider.NumberDecimalDigits = _numberDecimalDigits
                    _formatProvider.CurrencyDecimalDigits = _currencyDecimalDigits
                    _formatProvider.PercentDecimalDigits = _percentDecimalDigits
                End If
                _allowDecimal = True
                OnAllowDecimalChanged(EventArgs.Empty)
            End If

            ' Negatives are allowed exactly when the minimum is below zero: Minimum -5 turns
            ' AllowNegative on, Minimum 0 turns it off.
            If Not Me.AllowNegative And value < 0 Then
                _allowNegative = True
                OnAllowNegativeChanged(EventArgs.Empty)
            ElseIf Me.AllowNegative And value >= 0 Then
                _allowNegative = False
                OnAllowNegativeChanged(EventArgs.Empty)
            End If

            ' New minimum within the range: a blank unfocused box under a non-Accept BlankMode
            ' gets the in-range value nearest zero, and a non-blank unfocused value below the new
            ' minimum becomes the minimum under PropSetOutOfRangeMode ConvertToNearestRangeEnd.
            ' Fields are written directly and flagged, and the redisplay at the end raises the
            ' change events.
            If value <= _maximum Then
                If Me.Text = String.Empty AndAlso Not Me.Focused Then
                    If Me.BlankMode <> BlankModes.Accept Then
                        If _minimum > 0 Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                            _nullableValue = _minimum
                            nullableValueSet = True
                        ElseIf _maximum < 0 Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                            _nullableValue = _maximum
                            nullableValueSet = True
                        Else
                            OnBlankConverted(EventArgs.Empty)
                            _nullableValue = 0
                            nullableValueSet = True
                        End If
                    End If
                ElseIf Me.Text <> String.Empty AndAlso Not Me.Focused Then
                    If _nullableValue IsNot Nothing Then
                        If _minimum > _nullableValue Then
                            If PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                                OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                                _nullableValue = _minimum
                                nullableValueSet = True
                            End If
                        End If
                    ElseIf PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                        ' Text is present but no value is held; under ConvertToNearestRangeEnd the
                        ' minimum is filled in.
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        _nullableValue = _minimum
                        nullableValueSet = True
                    End If
                End If
            ElseIf value > _maximum Then
                ' bad input so force reset to new minimum
                _maximum = value

                ' A minimum above the current maximum drags the maximum up to it, leaving a
                ' one-value range; a range of 0..10 given Minimum 15 becomes 15..15. A blank
                ' unfocused box under a non-Accept BlankMode takes that value, and a value below
                ' it is converted or rejected under PropSetOutOfRangeMode.
                If Me.Text = String.Empty AndAlso Not Me.Focused AndAlso Me.BlankMode <> BlankModes.Accept Then
                    OnBlankConverted(EventArgs.Empty)
                    _nullableValue = value
                    nullableValueSet = True
                ElseIf Me.Text <> String.Empty AndAlso Not Me.Focused Then
                    If _nullableValue IsNot Nothing AndAlso _minimum > _nullableValue Then
                        If PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_value, Minimum, _minimum, _maximum))
                            _nullableValue = _minimum
                            nullableValueSet = True
                        ElseIf _minimum > _nullableValue AndAlso PropSetOutOfRangeMode = OutOfRangeModes.Reject Then
                            OnOutOfRangeRejected(EventArgs.Empty)
                        End If
                    End If
                End If
            End If

            ' Re-display the current value.
            If nullableValueSet Then
                ' Both branches show _nullableValue; DisplayNumber runs only when a flag is
                ' pending, and the text change or ValueUnsets then raises the change events and
                ' clears it.
                MyClass.DisplayNumber(_nullableValue, Not Me.Focused)
            ElseIf valueSet Then
                MyClass.DisplayNumber(_nullableValue, Not Me.Focused)
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates the maximum value that will be is permitted."), _
    DefaultValue(7.92E+28)> _
    Public Property Maximum() As Decimal
        Get
            Return _maximum
        End Get
        Set(ByVal value As Decimal)
            If _maximum = value Then
                Return
            End If
            _maximum = value
            OnMaximumChanged(EventArgs.Empty)

            ' Make sure that all of the other values are appropriate.

            If Not Me.AllowDecimal And value <> Decimal.Truncate(value) Then

                ' A fractional maximum while decimals are off turns decimals back on; here this
                ' goes through the AllowDecimal property, whose setter restores the provider's
                ' digit counts and redisplays.
                If Not (_formatProvider Is Nothing) Then
                    ' Need to set it so that it is set for the displayText call
                    _formatProvider.NumberDecimalDigits = _numberDecimalDigits
                    _formatProvider.CurrencyDecimalDigits = _currencyDecimalDigits
                    _formatProvider.PercentDecimalDigits = _percentDecimalDigits
                End If

                Me.AllowDecimal = True
                OnAllowDecimalChanged(EventArgs.Empty)
            End If
            ' A negative maximum forces AllowNegative on; unlike the Minimum setter, a maximum of
            ' zero or more never turns it off.
            If Not Me.AllowNegative And value < 0 Then
                _allowNegative = True
                OnAllowNegativeChanged(EventArgs.Empty)
            End If

            ' Mirror of the Minimum logic: a blank unfocused box under a non-Accept BlankMode gets
            ' the in-range value nearest zero, and an unfocused value above the new maximum is
            ' moved to it under ConvertToNearestRangeEnd or raises OutOfRangeRejected under
            ' Reject, in which case it stays as it was.
            If value >= _minimum Then
                If Me.Text = String.Empty AndAlso Not Me.Focused Then
                    If Me.BlankMode <> BlankModes.Accept Then
                        If _minimum > 0 Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                            _nullableValue = _minimum
                            nullableValueSet = True
                        ElseIf _maximum < 0 Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                            _nullableValue = _maximum
                            nullableValueSet = True
                        Else
                            OnBlankConverted(EventArgs.Empty)
                            _nullableValue = 0
                            nullableValueSet = True
                        End If
                    End If
                ElseIf Me.Text <> String.Empty AndAlso Not Me.Focused Then

                    If _nullableValue IsNot Nothing AndAlso _maximum < _nullableValue Then
                        If _maximum < _nullableValue AndAlso PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                            _nullableValue = _maximum
                            nullableValueSet = True
                        ElseIf _maximum < _nullableValue AndAlso PropSetOutOfRangeMode = OutOfRangeModes.Reject Then
                            OnOutOfRangeRejected(EventArgs.Empty)
                        End If
                    End If

                End If
            ElseIf value < _minimum Then
                ' bad input so force reset to new maximum
                _minimum = value

                ' A maximum below the current minimum drags the minimum down to it, so a range of
                ' 0..10 given Maximum -5 becomes -5..-5; a blank unfocused box under a non-Accept
                ' BlankMode takes that value.
                If Me.Text = String.Empty AndAlso Not Me.Focused AndAlso Me.BlankMode <> BlankModes.Accept Then
                    OnBlankConverted(EventArgs.Empty)
                    _nullableValue = value
                    nullableValueSet = True
                ElseIf Me.Text <> String.Empty AndAlso Not Me.Focused Then
                    If _nullableValue IsNot Nothing AndAlso _maximum < _nullableValue Then
                        If _maximum < _nullableValue AndAlso PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                            _nullableValue = _maximum
                            nullableValueSet = True
                        ElseIf _maximum < _nullableValue AndAlso PropSetOutOfRangeMode = OutOfRangeModes.Reject Then
                            OnOutOfRangeRejected(EventArgs.Empty)
                        End If
                    End If
                End If

            End If

            ' Re-display the current value.

            If nullableValueSet Then
                ' Same flag-driven redisplay as at the end of the Minimum setter.
                MyClass.DisplayNumber(_nullableValue, Not Me.Focused)
            ElseIf valueSet Then
                MyClass.DisplayNumber(_nullableValue, Not Me.Focused)
            End If

        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates how user entered out of range values are treated."), _
    DefaultValue(OutOfRangeModes.Accept)> _
    Public Property InputOutOfRangeMode() As OutOfRangeModes
        Get
            Return _InputOutOfRangeMode
        End Get
        Set(ByVal value As OutOfRangeModes)
            If _InputOutOfRangeMode = value Then
                Return
            End If

            _InputOutOfRangeMode = value
            OnInputOutOfRangeModeChanged(EventArgs.Empty)

            ' After the mode changes, an existing non-blank value is brought into range, but only
            ' when PropSetOutOfRangeMode is ConvertToNearestRangeEnd. A value below Minimum or
            ' above Maximum is set to that end, and both change events are raised here directly.
            If Me.Text <> String.Empty AndAlso _PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                If NullableValue IsNot Nothing Then
                    If _minimum > NullableValue Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        Me.NullableValue = _minimum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                        Me._value = _minimum
                        Me.OnValueChanged(EventArgs.Empty)

                    ElseIf _maximum < NullableValue Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        Me.NullableValue = _maximum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                        Me._value = _maximum
                        Me.OnValueChanged(EventArgs.Empty)

                    End If
                ElseIf BlankMode = BlankModes.ConvertToZeroOrNearestRangeEnd Then
                    ' No value is held although text is present; under
                    ' ConvertToZeroOrNearestRangeEnd the plain _value, which is 0 for a blank, is
                    ' compared with the range, so a range wholly above or below zero fills in its
                    ' nearer end.
                    If _minimum > _value Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        _nullableValue = _minimum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        Me._value = _minimum
                        Me.OnValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                    ElseIf _maximum < _value Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        _nullableValue = _maximum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        Me._value = _maximum
                        Me.OnValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                    End If
                End If

                ' Updates the text: a value that now sits on a positive Minimum or a negative
                ' Maximum, with a flag pending, is redisplayed; otherwise ValueUnsets raises any
                ' pending change events without touching the text.
                If Me.Text <> String.Empty AndAlso _PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd Then
                    If _nullableValue IsNot Nothing Then
                        If _minimum = _nullableValue AndAlso _minimum > 0 AndAlso (nullableValueSet = True OrElse valueSet = True) Then
                            Me.DisplayNumber(_minimum, Not Me.Focused)

                        ElseIf _maximum = _nullableValue AndAlso _maximum < 0 AndAlso (nullableValueSet = True OrElse valueSet = True) Then
                            Me.DisplayNumber(_maximum, Not Me.Focused)

                        Else
                            MyClass.ValueUnsets()
                        End If
                    End If

                    'standard input handling
                ElseIf Me.Text = String.Empty AndAlso _PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                    Me.BlankMode = BlankModes.ConvertToZeroOrNearestRangeEnd Then
                    If _minimum > 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        DisplayNumber(_minimum, Not Me.Focused)

                    ElseIf _maximum < 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        DisplayNumber(_maximum, Not Me.Focused)

                    Else
                        DisplayNumber(0, Not Me.Focused)
                        OnBlankConverted(EventArgs.Empty)

                    End If
                End If
            End If

        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates how out of range values resulting from changes to the Minimum or Maximum are treated."), _
    DefaultValue(OutOfRangeModes.Accept)> _
    Public Property PropSetOutOfRangeMode() As OutOfRangeModes
        Get
            Return _PropSetOutOfRangeMode
        End Get
        Set(ByVal value As OutOfRangeModes)
            If _PropSetOutOfRangeMode = value Then
                Return
            End If

            _PropSetOutOfRangeMode = value
            OnPropSetOutOfRangeModeChanged(EventArgs.Empty)

            ' Only switching to ConvertToNearestRangeEnd acts on the current value; switching to
            ' Accept or Reject leaves it alone. Example: range 0..100 and value 150: both fields
            ' become 100, and OutOfRangeConverted, NullableValueChanged and ValueChanged are
            ' raised here.
            If value = OutOfRangeModes.ConvertToNearestRangeEnd Then
                ' deals with NullableValue
                If _nullableValue IsNot Nothing Then
                    If _minimum > _nullableValue Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        _nullableValue = _minimum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                        Me._value = _minimum
                        Me.OnValueChanged(EventArgs.Empty)

                    ElseIf _maximum < _nullableValue Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        _nullableValue = _maximum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                        Me._value = _maximum
                        Me.OnValueChanged(EventArgs.Empty)

                    End If

                ElseIf BlankMode = BlankModes.ConvertToZeroOrNearestRangeEnd Then
                    If _minimum > _value Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        _nullableValue = _minimum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        Me._value = _minimum
                        Me.OnValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                    ElseIf _maximum < _value Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        _nullableValue = _maximum
                        Me.OnNullableValueChanged(EventArgs.Empty)
                        Me._value = _maximum
                        Me.OnValueChanged(EventArgs.Empty)
                        nullableValueSet = True

                    End If
                End If

                ' deals with DisplayText
                If Me.Text <> String.Empty AndAlso value = OutOfRangeModes.ConvertToNearestRangeEnd Then
                    ' Same text update as in the InputOutOfRangeMode setter: redisplay for a
                    ' positive Minimum or negative Maximum with a flag pending, otherwise flush
                    ' pending events through ValueUnsets.
                    If _nullableValue IsNot Nothing Then
                        If _minimum = _nullableValue AndAlso _minimum > 0 AndAlso (nullableValueSet = True OrElse valueSet = True) Then
                            Me.DisplayNumber(_minimum, Not Me.Focused)

                        ElseIf _maximum = _nullableValue AndAlso _maximum < 0 AndAlso (nullableValueSet = True OrElse valueSet = True) Then
                            Me.DisplayNumber(_maximum, Not Me.Focused)

                        Else
                            MyClass.ValueUnsets()
                        End If
                    End If

                ElseIf Me.Text = String.Empty AndAlso value = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                    Me.BlankMode = BlankModes.ConvertToZeroOrNearestRangeEnd Then
                    ' Blank text under ConvertToZeroOrNearestRangeEnd shows the in-range value
                    ' nearest zero; only the text is written here, and the resulting change goes
                    ' through OnTextChanged.
                    If _minimum > 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                        DisplayNumber(_minimum, Not Me.Focused)

                    ElseIf _maximum < 0 Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                        DisplayNumber(_maximum, Not Me.Focused)

                    Else
                        DisplayNumber(0, Not Me.Focused)
                        OnBlankConverted(EventArgs.Empty)

                    End If
                End If
            End If
        End Set
    End Property

    <Category("Appearance"), _
    Description("The standard or custom format string used to format the number in the control."), _
    DefaultValue("")> _
    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal value As String)
            If _format = value Then
                Return
            End If
            _format = value
            ' The flag set next makes the redisplay's OnTextChanged keep the stored value instead
            ' of re-parsing the newly formatted text, and raise NullableValueChanged.
            OnFormatChanged(EventArgs.Empty)
            ' set to format display
            nullableValueSet = True
            ' Update the text using the new property state.
            MyClass.DisplayNumber(Me.NullableValue, Not Me.Focused)
        End Set
    End Property

    <Browsable(False)> _
    Public Property FormatProvider() As NumberFormatInfo
        Get
            Return _formatProvider
        End Get
        Set(ByVal value As NumberFormatInfo)
            ' Compared by reference, so assigning a different object with equal settings still
            ' counts as a change.
            If (Me.FormatProvider Is value) Then
                Return
            End If
            _formatProvider = value
            If Not _formatProvider Is Nothing Then
                ' Saves the new provider's digit counts so they can be restored if AllowDecimal is
                ' turned off and back on; without a provider 2 is stored for each.
                _numberDecimalDigits = Me.FormatProvider.NumberDecimalDigits
                _currencyDecimalDigits = Me.FormatProvider.CurrencyDecimalDigits
                _percentDecimalDigits = Me.FormatProvider.PercentDecimalDigits
            Else
                ' Default for Singles and doubles.
                _numberDecimalDigits = 2
                _currencyDecimalDigits = 2
                _percentDecimalDigits = 2
            End If
            ' With decimals off, the new provider is zeroed at once, matching what the
            ' AllowDecimal setter does.
            If Me.AllowDecimal = False AndAlso _formatProvider IsNot Nothing Then
                _formatProvider.NumberDecimalDigits = 0
                _formatProvider.CurrencyDecimalDigits = 0
                _formatProvider.PercentDecimalDigits = 0
            End If
            OnFormatProviderChanged(EventArgs.Empty)
            nullableValueSet = True
            ' Update the text using the new property state.
            MyClass.DisplayNumber(Me.NullableValue, Not Me.Focused)
        End Set
    End Property

    <Category("Appearance"), _
    Description("The value contained in the control, with support for null values.")> _
    Public Property NullableValue() As Nullable(Of Decimal)
        Get
            Return _nullableValue
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            ' chk for valid number
            If Not MyClass.ValidateNumber(value) Then
                ' Leaving without a change: ValidateNumber has beeped and refused a negative value
                ' without AllowNegative, a fraction without AllowDecimal, or Nothing under a
                ' BlankMode other than Accept.
                Return
            End If

            ' Range handling for values set in code under PropSetOutOfRangeMode, skipped while
            ' OnValidated is redisplaying: Reject raises OutOfRangeRejected and leaves the value
            ' unchanged, ConvertToNearestRangeEnd replaces it with the nearer end, and Accept
            ' stores it as given. Example: range 10..100 under ConvertToNearestRangeEnd turns 150
            ' into 100 and 5 into 10.
            If value IsNot Nothing Then

                If value < _minimum Then
                    If PropSetOutOfRangeMode = OutOfRangeModes.Reject AndAlso Not allowFormattingWhenFocused Then
                        OnOutOfRangeRejected(EventArgs.Empty)
                        Return
                    End If
                End If
                If value > _maximum Then
                    If PropSetOutOfRangeMode = OutOfRangeModes.Reject AndAlso Not allowFormattingWhenFocused Then
                        OnOutOfRangeRejected(EventArgs.Empty)
                        Return
                    End If
                End If
                If value < _minimum Then
                    If PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                            Not allowFormattingWhenFocused Then
                        OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs( _
                            value, _minimum, _minimum, _maximum))
                        value = _minimum
                    End If
                End If
                If value > _maximum Then
                    If PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                            Not allowFormattingWhenFocused Then
                        value = _maximum
                    End If
                End If
            End If

            ' Nullable Equals treats two Nothing values as equal and otherwise compares the
            ' numbers, so assigning the current value again does nothing.
            If _nullableValue.Equals(value) Then
                Return
            End If
            ' The flag makes the coming text change raise NullableValueChanged; ValueChanged is
            ' raised right here when the plain value moves, with Nothing mapped to 0.
            nullableValueSet = True
            _nullableValue = value
            If _nullableValue IsNot Nothing Then
                If _value <> value.Value Then
                    _value = value.Value
                    OnValueChanged(EventArgs.Empty)
                End If
            ElseIf _value <> 0 Then
                _value = 0
                OnValueChanged(EventArgs.Empty)
            End If

            ' Update the text using the new property state.
            MyClass.DisplayNumber(NullableValue, Not Me.Focused)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer, the code editor and data binding so that the number is bound and
    ''' edited through NullableValue; reading and writing still go straight to the base text box.
    ''' </summary>
    <Browsable(False), _
    EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
    Bindable(False)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Value() As Decimal
        Get
            Return _value
        End Get
        Set(ByVal value As Decimal)
            If Not MyClass.ValidateNumber(value) Then
                Return
            End If
            ' Only Reject is enforced here: under ConvertToNearestRangeEnd an out-of-range value
            ' is stored as given, and DisplayNumber clamps only the shown text when unfocused.
            If value < _minimum AndAlso PropSetOutOfRangeMode = OutOfRangeModes.Reject AndAlso _
                    Not allowFormattingWhenFocused Then
                OnOutOfRangeRejected(EventArgs.Empty)
                Return
            End If
            If value > _maximum AndAlso PropSetOutOfRangeMode = OutOfRangeModes.Reject AndAlso _
                    Not allowFormattingWhenFocused Then
                OnOutOfRangeRejected(EventArgs.Empty)
                Return
            End If

            If _value = value Then
                Return
            End If
            ' Sets NullableValue too, but leaves the change events to OnTextChanged through the
            ' valueSet flag, or to ValueUnsets when the text does not change.
            valueSet = True
            _value = value
            _nullableValue = value
            ' Update the text using the new property state.
            MyClass.DisplayNumber(value, Not Me.Focused)
        End Set
    End Property

    <Category("Behavior"), _
    Description("Occurs when the AllowDecimal property value changes.")> _
    Public Event AllowDecimalChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the AllowNegative property value changes.")> _
    Public Event AllowNegativeChanged As EventHandler

#Region "Attributes to Hide Region"
    <Category("Behavior"), _
    Description("Occurs when the BeepOnInvalidInput property value changes.")> _
    Public Event BeepOnInvalidInputChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the SendEventOnInvalidKey property value changes.")> _
    Public Event SendEventOnInvalidKeyChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the SendEventOnInvalidPaste property value changes.")> _
    Public Event SendEventOnInvalidPasteChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the BlankMode property value changes.")> _
    Public Event BlankModeChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the BlankMode property causes a value to be rejected.")> _
    Public Event BlankRejected As EventHandler

    <Category("Message"), _
    Description("Occurs when the an BlankMode property causes a value to be made non-blank.")> _
    Public Event BlankConverted As EventHandler

    <Category("Behavior Changed"), _
    Description("Occurs when the Minimum property value changes.")> _
    Public Event MinimumChanged As EventHandler

    <Category("Behavior Changed"), _
    Description("Occurs when the Maximum property value changes.")> _
    Public Event MaximumChanged As EventHandler

    <Category("Behavior"), _
    Description("Occurs when the InputOutOfRangeMode property value changes.")> _
    Public Event InputOutOfRangeModeChanged As EventHandler


    <Category("Behavior"), _
    Description("Occurs when the PropSetOutOfRangeMode property value changes.")> _
    Public Event PropSetOutOfRangeModeChanged As EventHandler

    ''' <summary>
    ''' Raised by the setters under PropSetOutOfRangeMode Reject and by OnValidating under
    ''' InputOutOfRangeMode Reject.
    ''' </summary>
    <Category("Behavior"), _
    Description("Occurs when the InputOutOfRangeMode or InputOutOfRangeMode property casues a value to be rejected.")> _
    Public Event OutOfRangeRejected As EventHandler
#End Region

    <Category("Property Changed"), _
    Description("Occurs when the Format property value changes.")> _
    Public Event FormatChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the FormatProvider property value changes.")> _
    Public Event FormatProviderChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the NullableValue property value changes.")> _
    Public Event NullableValueChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the Value property value changes.")> _
    Public Event ValueChanged As EventHandler

    <Category("Message"), _
    Description("Occurs when the an Invalid Key Event happens.")> _
    Public Event InvalidKey As EventHandler(Of InvalidKeyEventArgs)

    <Category("Message"), _
    Description("Occurs when the an Invalid Paste Event happens.")> _
    Public Event InvalidPaste As EventHandler(Of InvalidPasteEventArgs)

    ''' <summary>
    ''' Raised just before a value is moved into range or a blank is filled with a range end;
    ''' callers pass the old value, the new value, then Minimum and Maximum.
    ''' </summary>
    <Category("Message"), _
    Description("Occurs when the an Invalid Paste Event happens.")> _
    Public Event OutOfRangeConverted As EventHandler(Of OutOfRangeConvertedEventArgs)

    ''' <summary>
    ''' One overridable raiser per event, so a derived control can act before the handlers or, by
    ''' not calling the base, in place of them.
    ''' </summary>
    Protected Overridable Sub OnAllowDecimalChanged(ByVal e As EventArgs)
        RaiseEvent AllowDecimalChanged(Me, e)
    End Sub

    Protected Overridable Sub OnAllowNegativeChanged(ByVal e As EventArgs)
        RaiseEvent AllowNegativeChanged(Me, e)
    End Sub

    Protected Overridable Sub OnBeepOnInvalidInputChanged(ByVal e As EventArgs)
        RaiseEvent BeepOnInvalidInputChanged(Me, e)
    End Sub

    Protected Overridable Sub OnSendEventOnInvalidKeyChanged(ByVal e As EventArgs)
        RaiseEvent SendEventOnInvalidKeyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnSendEventOnInvalidPasteChanged(ByVal e As EventArgs)
        RaiseEvent SendEventOnInvalidPasteChanged(Me, e)
    End Sub

    Protected Overridable Sub OnBlankModeChanged(ByVal e As EventArgs)
        RaiseEvent BlankModeChanged(Me, e)
    End Sub

    Protected Overridable Sub OnBlankRejected(ByVal e As EventArgs)
        RaiseEvent BlankRejected(Me, e)
    End Sub

    Protected Overridable Sub OnBlankConverted(ByVal e As EventArgs)
        RaiseEvent BlankConverted(Me, e)
    End Sub

    Protected Overridable Sub OnFormatChanged(ByVal e As EventArgs)
        RaiseEvent FormatChanged(Me, e)
    End Sub

    Protected Overridable Sub OnFormatProviderChanged(ByVal e As EventArgs)
        RaiseEvent FormatProviderChanged(Me, e)
    End Sub

    Protected Overridable Sub OnMinimumChanged(ByVal e As EventArgs)
        RaiseEvent MinimumChanged(Me, e)
    End Sub

    Protected Overridable Sub OnMaximumChanged(ByVal e As EventArgs)
        RaiseEvent MaximumChanged(Me, e)
    End Sub

    Protected Overridable Sub OnInputOutOfRangeModeChanged(ByVal e As EventArgs)
        RaiseEvent InputOutOfRangeModeChanged(Me, e)
    End Sub

    Protected Overridable Sub OnPropSetOutOfRangeModeChanged(ByVal e As EventArgs)
        RaiseEvent PropSetOutOfRangeModeChanged(Me, e)
    End Sub

    Protected Overridable Sub OnOutOfRangeRejected(ByVal e As EventArgs)
        RaiseEvent OutOfRangeRejected(Me, e)
    End Sub

    Protected Overridable Sub OnNullableValueChanged(ByVal e As EventArgs)
        RaiseEvent NullableValueChanged(Me, e)
    End Sub

    Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Unlike the EventArgs raisers, these three pass on the sender given by the caller; each call
    ''' in this class passes Me.
    ''' </summary>
    Protected Overridable Sub OnInvalidKey(ByVal sender As Object, ByVal e As InvalidKeyEventArgs)
        RaiseEvent InvalidKey(sender, e)
    End Sub

    Protected Overridable Sub OnInvalidPaste(ByVal sender As Object, ByVal e As InvalidPasteEventArgs)
        RaiseEvent InvalidPaste(sender, e)
    End Sub

    Protected Overridable Sub OnOutOfRangeConverted(ByVal sender As Object, ByVal e As OutOfRangeConvertedEventArgs)
        RaiseEvent OutOfRangeConverted(sender, e)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        ' Display the raw value (when the cell is given the focus).
        If reformatOnEnter Then
            ' Shows the stored number in general format and without range clamping, so formatted
            ' text turns into plain digits the keystroke filter accepts. Example with a provider
            ' using comma grouping and a point separator: Format N2 shows 1,234.50 when unfocused,
            ' and on entry the text becomes 1234.5.
            MyClass.DisplayNumber(Me.NullableValue, False)
        Else
            ' Reset the flag.
            reformatOnEnter = True
        End If
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim inputChar As Char = e.KeyChar
        ' Control characters such as Backspace pass unchecked. For any other character the text it
        ' would produce is tested, and setting Handled stops the base text box from inserting it.
        ' Example: text 12 with the caret at the end and the key a gives 12a, which fails every
        ' check, so it is dropped with a beep and InvalidKey.
        Touched = True
        If Not Char.IsControl(inputChar) Then
            ' Test the proposed input.
            e.Handled = Not ValidatePartialText(CStr(inputChar))

            ' Make a sound when the input is rejected.
            If e.Handled Then
                PlayInvalidInputSound()
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Text pastes never reach the base text box. Accepted text goes through
        ' PasteClipboardText, and refused text plays the invalid-input sound. Other clipboard
        ' formats fall through to the base.
        If m.Msg = WM_PASTE AndAlso Clipboard.ContainsText Then
            If ValidatePastedText() Then
                PasteClipboardText()
            Else
                PlayInvalidInputSound()
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Runs after every text change, whether typed, pasted or written by a setter. The previous
        ' values are captured so that, on the path for typed text, events fire only for real
        ' changes.
        Dim previousNullableValue As Nullable(Of Decimal) = _nullableValue
        Dim previousValue As Decimal = _value
        Dim value As Decimal = Nothing
        Dim TextCheck As String = Me.Text
        Dim provider As NumberFormatInfo = GetFormatProvider()
        ' Empty text means no value while focused, or at any time under BlankMode Accept;
        ' otherwise the text goes through the parse below.
        If Me.TextLength = 0 AndAlso (Me.Focused OrElse MyClass.BlankMode = BlankModes.Accept) Then
            _nullableValue = Nothing
            _value = Nothing
        Else
            Dim PercentSymbol As String = provider.PercentSymbol
            ' Text carrying a percent or per-mille symbol is not parsed here; the value already
            ' held is kept.
            Dim containsPercentageSymbol As Boolean = Me.Text.Contains(PercentSymbol)
            Dim PerMilleSymbol As String = provider.PerMilleSymbol
            Dim containsPerMilleSymbol As Boolean = Me.Text.Contains(PerMilleSymbol)
            ' A Percentage or PerMille symbol is present.
            If containsPercentageSymbol Or containsPerMilleSymbol Then
                ' Assume that any parsing error is because of formatting characters.
                value = _value
            Else
                ' A Nothing FormatProvider makes Decimal.TryParse use the current culture, the
                ' same fallback as GetFormatProvider.
                ' Assume that any parsing error is because of formatting characters.
                If Not Decimal.TryParse(TextCheck, GetNumberStyles(True, True, True), FormatProvider, value) Then
                    value = _value
                End If
            End If
            ' Format the display value to the number format.
            If allowFormattingWhenFocused Then
                ' During OnValidated the text to show is rebuilt from _value with Format and the
                ' provider, and the parsed result is replaced by the held value, so formatting
                ' never changes the number.
                If Me.NullableValue Is Nothing Then
                    TextCheck = ""
                    value = _value
                Else
                    TextCheck = _value.ToString(Me.Format, FormatProvider)
                    value = Me.Value
                End If
            End If
        End If
        'Assume that if any of these flags are set, then the value of nullableValue has been changed.
        If nullableValueSet Then
            ' A setter changed the text: the stored _nullableValue wins over the text, _value is
            ' synced from it with Nothing as 0, and ValueChanged fires only if that moved it. The
            ' flag is cleared last, after the base TextChanged event.
            OnNullableValueChanged(EventArgs.Empty)
            If Not _nullableValue Is Nothing Then
                _value = _nullableValue.Value
            Else
                _value = 0
            End If
            If _value <> previousValue Then OnValueChanged(EventArgs.Empty)
            MyBase.OnTextChanged(e)
            nullableValueSet = False
        ElseIf valueSet Then
            ' The Value setter changed the text: both change events are raised without comparing,
            ' since that setter already stored both fields.
            OnValueChanged(EventArgs.Empty)
            OnNullableValueChanged(EventArgs.Empty)
            MyBase.OnTextChanged(e)
            valueSet = False
        Else
            ' Set the display text.
            ' A lone negative sign and/or decimal separator is cleared.
            If allowFormattingWhenFocused Then
                ' Typed text. While OnValidated formats, or when unfocused, a lone negative sign,
                ' decimal separator, or sign followed by separator is cleared to blank; otherwise
                ' the text is set to TextCheck, the formatted text in the first case and the
                ' unchanged text in the second. Assigning Text here can raise TextChanged again
                ' and re-enter this method.
                If Me.Text = Me.GetFormatProvider.NegativeSign OrElse _
                    Me.Text = Me.GetFormatProvider.NumberDecimalSeparator OrElse _
                    Me.Text = Me.GetFormatProvider.NegativeSign & Me.GetFormatProvider.NumberDecimalSeparator Then
                    Me.Text = ""
                    value = 0
                Else
                    Me.Text = TextCheck
                End If
            ElseIf Not Me.Focused Then
                If Me.Text = Me.GetFormatProvider.NegativeSign OrElse _
                    Me.Text = Me.GetFormatProvider.NumberDecimalSeparator OrElse _
                    Me.Text = Me.GetFormatProvider.NegativeSign & Me.GetFormatProvider.NumberDecimalSeparator Then
                    Me.Text = ""
                    value = 0
                Else
                    Me.Text = TextCheck
                End If
            Else
                ' While focused the text is kept as typed, so a partial entry such as a lone -
                ' stays visible.
                If Me.Text <> TextCheck Then
                    Me.Text = TextCheck
                End If
            End If
            MyBase.OnTextChanged(e)
            ' If the parsed number differs from Value it is stored, with blank text meaning
            ' Nothing. Example: focused, typing - into an empty box fails to parse, leaving 0 and
            ' NullableValue Nothing; typing 5 next gives -5, which is stored in both fields.
            If value <> Me.Value Then
                _value = value

                If Me.Text = "" Then
                    _nullableValue = Nothing
                Else
                    _nullableValue = value
                End If
            Else
                ' Same number as before: blank text or a lone sign or separator still means no
                ' value, anything else keeps the number. This is how a box showing only - holds
                ' Nothing.
                If Me.Text = "" OrElse Me.Text = Me.GetFormatProvider.NegativeSign OrElse _
                    Me.Text = Me.GetFormatProvider.NumberDecimalSeparator OrElse _
                    Me.Text = Me.GetFormatProvider.NegativeSign & Me.GetFormatProvider.NumberDecimalSeparator Then

                    _value = value
                    _nullableValue = Nothing
                Else
                    _value = value

                    _nullableValue = value
                End If

            End If
            ' Change events for typed text are decided by comparison with the values captured on
            ' entry, so an edit that leaves the number the same raises none.
            If Not (_nullableValue.Equals(previousNullableValue)) Then OnNullableValueChanged(EventArgs.Empty)
            If _value <> previousValue Then OnValueChanged(EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnValidated(ByVal e As EventArgs)
        ' The flag is raised around the formatted redisplay so DisplayNumber clamps under
        ' InputOutOfRangeMode and OnTextChanged writes the Format text. The base Validated event
        ' is raised while it is still set, so values assigned by its handlers skip the
        ' PropSetOutOfRangeMode checks.
        allowFormattingWhenFocused = True
        MyClass.DisplayNumber(Me.NullableValue, True)
        MyBase.OnValidated(e)
        allowFormattingWhenFocused = False
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        ' The checks run in order and each is skipped once the focus change is cancelled; first, a
        ' blank under Reject cancels and raises BlankRejected.
        If Not e.Cancel Then
            e.Cancel = _nullableValue Is Nothing AndAlso Me.BlankMode = BlankModes.Reject
            If e.Cancel Then OnBlankRejected(EventArgs.Empty)
        End If

        ' A blank under ConvertToZeroOrNearestRangeEnd becomes the in-range value nearest zero, so
        ' a range of 5..10 gives 5. Only _nullableValue is written; the flag makes OnValidated's
        ' redisplay sync _value and raise the change events.
        If Not e.Cancel AndAlso _nullableValue Is Nothing AndAlso Me.BlankMode = BlankModes.ConvertToZeroOrNearestRangeEnd Then
            nullableValueSet = True
            If 0 < _minimum Then
                OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _minimum, _minimum, _maximum))
                _nullableValue = _minimum
            ElseIf 0 > _maximum Then
                OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs(_nullableValue, _maximum, _minimum, _maximum))
                _nullableValue = _maximum
            Else
                _nullableValue = 0
                OnBlankConverted(EventArgs.Empty)
            End If
        End If

        ' Handle normal numeric values and reject minimum if requested (the blank mode was already handled
        ' above)
        If Not e.Cancel And _nullableValue IsNot Nothing Then
            ' Example with range 0..100 under Reject: a typed 150 passes this lower check and is
            ' cancelled by the upper one, with OutOfRangeRejected, a beep and focus kept.
            e.Cancel = Me.NullableValue.Value < _minimum AndAlso Me.InputOutOfRangeMode = OutOfRangeModes.Reject
            If e.Cancel Then
                OnOutOfRangeRejected(EventArgs.Empty)
            End If
        End If

        ' Handle normal numeric values and reject maximum if requested (the blank mode was already handled
        ' above)
        If Not e.Cancel And _nullableValue IsNot Nothing Then
            e.Cancel = Me.NullableValue.Value > _maximum AndAlso Me.InputOutOfRangeMode = OutOfRangeModes.Reject
            If e.Cancel Then
                OnOutOfRangeRejected(EventArgs.Empty)
            End If
        End If

        ' Under ConvertToNearestRangeEnd the plain Value is compared with the ends and
        ' _nullableValue set to the nearer one. Example: range 10..20 and a typed 25 becomes 20,
        ' shown by OnValidated, whose text change then sets _value to 20.
        If Not e.Cancel AndAlso Me.InputOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd _
                AndAlso Me.Value < _minimum And _nullableValue IsNot Nothing Then
            nullableValueSet = True
            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs( _
                _nullableValue, _minimum, _minimum, _maximum))
            _nullableValue = _minimum
        End If

        If Not e.Cancel AndAlso Me.InputOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd _
                AndAlso Me.Value > _maximum And _nullableValue IsNot Nothing Then
            nullableValueSet = True
            OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs( _
                _nullableValue, _maximum, _minimum, _maximum))
            _nullableValue = _maximum
        End If

        ' Make a sound and re-display the text when input is rejected.
        If e.Cancel Then
            ' Cancelled: beep, and stop the next OnEnter from replacing the rejected text. The
            ' base call then raises Validating, whose handlers see the control's own verdict and
            ' may still cancel.
            PlayInvalidInputSound()
            reformatOnEnter = False
        End If
        MyBase.OnValidating(e)
    End Sub

    ' Displays a number (or blank) in the text box.
    Private Sub DisplayNumber(ByVal number As Nullable(Of Decimal), ByVal applyFormatting As Boolean)

        ' Update the text value.
        If Not (number.HasValue OrElse MyClass.BlankMode <> BlankModes.Accept) Then
            ' ensure the current value matches the value of the number parameter
            If Text = String.Empty Then
                ' Nothing under BlankMode Accept clears the text; when it is already empty no
                ' TextChanged follows, so ValueUnsets raises pending change events instead.
                ' Nothing under BlankMode Reject matches neither branch, and the text is left as
                ' it is.
                MyClass.ValueUnsets()
            Else
                Me.Text = String.Empty
            End If
        ElseIf number.HasValue OrElse MyClass.BlankMode <> BlankModes.Reject Then
            ' A blank reaches here only under ConvertToZeroOrNearestRangeEnd, and shows as 0. When
            ' decimals are off the next step truncates toward zero rather than rounding: 2.7
            ' shows as 2 and -2.7 as -2.
            Dim valueLocal = number.GetValueOrDefault()

            ' In case AllowDecimal was set to false after the constructor was run.
            If Not Me.AllowDecimal Then valueLocal = Decimal.Truncate(valueLocal)

            ' Range clamp for the shown number only, applied when formatting: InputOutOfRangeMode
            ' decides during OnValidated, PropSetOutOfRangeMode at other times. Example: range
            ' 0..10 under ConvertToNearestRangeEnd, unfocused, 15 raises OutOfRangeConverted and
            ' shows 10; the stored fields are left to the callers.
            If applyFormatting AndAlso ((InputOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                    allowFormattingWhenFocused) OrElse _
                    (PropSetOutOfRangeMode = OutOfRangeModes.ConvertToNearestRangeEnd AndAlso _
                    Not allowFormattingWhenFocused)) Then
                If valueLocal < _minimum Then
                    OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs( _
                        valueLocal, _minimum, _minimum, _maximum))
                    valueLocal = _minimum
                End If
                If valueLocal > _maximum Then
                    OnOutOfRangeConverted(Me, New OutOfRangeConvertedEventArgs( _
                        valueLocal, _maximum, _minimum, _maximum))
                    valueLocal = _maximum
                End If
            End If

            ' Without formatting the format string is Nothing, giving Decimal's general text in
            ' the provider's symbols. Identical text raises no TextChanged, so ValueUnsets flushes
            ' the pending flags instead.
            Dim tempText As String = If(applyFormatting, MyClass.Format, Nothing)
            If Me.Text <> valueLocal.ToString(tempText, MyClass.FormatProvider) Then
                Me.Text = valueLocal.ToString(tempText, MyClass.FormatProvider)
            Else
                MyClass.ValueUnsets()
                Return
            End If
        End If
    End Sub

    ' Parses a String value and displays the resulting number.
    Private Sub DisplayText(ByVal text As String, ByVal applyFormatting As Boolean)
        ' Parses with every style the current AllowNegative and AllowDecimal permit, thousands,
        ' currency and percent included. TryParse's return is not checked: on failure it leaves
        ' value at 0, so such text shows as 0, while empty text shows as blank.
        Dim variable As Nullable(Of Decimal) = Nothing
        If String.IsNullOrEmpty(text) Then
            ' Do not display anything.
            ' Leave variable with "Nothing" for NULL display
        Else
            ' Display the text value (cut incorrect digits).
            Dim value As Decimal
            Decimal.TryParse(text, GetNumberStyles(True, True, True), _
                FormatProvider, value)
            variable = value
        End If
        ' Display the number as a String.
        MyClass.DisplayNumber(variable, applyFormatting)
    End Sub

    Private Function GetCurrencyPattern(ByVal number As Decimal) As String
        Dim provider As NumberFormatInfo = GetFormatProvider()
        Dim pattern As String
        ' The template is picked by the sign of the number; a negative number with
        ' CurrencyNegativePattern 1 gives -$n.
        If number < 0 Then
            pattern = currencyNegativePatterns(provider.CurrencyNegativePattern)
        Else
            pattern = currencyPositivePatterns(provider.CurrencyPositivePattern)
        End If
        Return pattern
    End Function

    Private Function GetPercentPattern(ByVal number As Decimal) As String
        Dim provider As NumberFormatInfo = GetFormatProvider()
        Dim pattern As String
        If number < 0 Then
            pattern = percentNegativePatterns(provider.PercentNegativePattern)
        Else
            pattern = percentPositivePatterns(provider.PercentPositivePattern)
        End If
        Return pattern

    End Function
    Private Function GetNumberStyles(ByVal allowFormatting As Boolean, _
        ByVal allowCurrency As Boolean, ByVal allowPercent As Boolean) As NumberStyles
        ' The ordering and checking of styles can effect a number.
        Dim styles As NumberStyles = NumberStyles.None
        ' Builds the NumberStyles for Decimal.TryParse from the current settings: thousands with
        ' formatting, the currency symbol plus any white space the positive pattern puts beside
        ' it, and sign handling only when AllowNegative is on, so with it off a typed - cannot
        ' parse. Example: with negatives and decimals on and CurrencyNegativePattern 0, (True,
        ' True, True) includes AllowThousands, AllowCurrencySymbol, AllowLeadingSign,
        ' AllowParentheses and AllowDecimalPoint.
        If allowFormatting Then
            ' Allow the group separator to be skippped.
            styles = styles Or NumberStyles.AllowThousands
        End If
        If allowCurrency Then
            ' Allow the currency symbol and separators to be skipped.
            styles = styles Or NumberStyles.AllowCurrencySymbol
            Dim provider As NumberFormatInfo = GetFormatProvider()
            Select Case (provider.CurrencyPositivePattern)
                Case 2
                    styles = styles Or NumberStyles.AllowLeadingWhite
                Case 3
                    styles = styles Or NumberStyles.AllowTrailingWhite
            End Select
        End If
        If allowPercent Then
            Dim provider As NumberFormatInfo = GetFormatProvider()
            Select Case (provider.PercentPositivePattern)
                Case 0
                    styles = styles Or NumberStyles.AllowTrailingWhite
                Case 3
                    styles = styles Or NumberStyles.AllowLeadingWhite
            End Select
        End If
        If Me.AllowNegative Then
            ' Allow a sign to be skipped.
            styles = styles Or NumberStyles.AllowLeadingSign
            ' The negative layout comes from the currency pattern when currency is allowed, else
            ' the percent pattern, else the number pattern. Patterns with parentheses add
            ' AllowParentheses, a sign after the number adds AllowTrailingSign, and spaces add the
            ' matching white-space style. Example: NumberNegativePattern 3 (n-) lets the plain
            ' number check read 5- as -5.
            If allowCurrency Then
                Dim provider As NumberFormatInfo = GetFormatProvider()
                Select Case (provider.CurrencyNegativePattern)
                    Case 0, 4
                        styles = styles Or NumberStyles.AllowParentheses
                    Case 3, 6, 7
                        styles = styles Or NumberStyles.AllowTrailingSign
                    Case 8
                        styles = styles Or NumberStyles.AllowTrailingWhite
                    Case 9
                        styles = styles Or NumberStyles.AllowLeadingWhite
                    Case 10, 13
                        styles = styles Or NumberStyles.AllowTrailingSign
                        styles = styles Or NumberStyles.AllowTrailingWhite
                    Case 11
                        styles = styles Or NumberStyles.AllowTrailingSign
                        styles = styles Or NumberStyles.AllowLeadingWhite
                    Case 14
                        styles = styles Or NumberStyles.AllowParentheses
                        styles = styles Or NumberStyles.AllowLeadingWhite
                    Case 15
                        styles = styles Or NumberStyles.AllowParentheses
                        styles = styles Or NumberStyles.AllowTrailingWhite
                End Select
            ElseIf allowPercent Then
                Dim provider As NumberFormatInfo = GetFormatProvider()
                Select Case (provider.PercentNegativePattern)
                    Case 0
                        styles = styles Or NumberStyles.AllowTrailingWhite
                    Case 4, 5, 6
                        styles = styles Or NumberStyles.AllowTrailingSign
                    Case 7
                        styles = styles Or NumberStyles.AllowLeadingWhite
                    Case 8, 11
                        styles = styles Or NumberStyles.AllowTrailingSign
                        styles = styles Or NumberStyles.AllowTrailingWhite
                    Case 9
                        styles = styles Or NumberStyles.AllowTrailingSign
                        styles = styles Or NumberStyles.AllowLeadingWhite
                End Select
            Else
                Dim provider As NumberFormatInfo = GetFormatProvider()
                Select Case (provider.NumberNegativePattern)
                    Case 0
                        styles = styles Or NumberStyles.AllowParentheses
                    Case 2
                        styles = styles Or NumberStyles.AllowLeadingWhite
                    Case 3
                        styles = styles Or NumberStyles.AllowTrailingSign
                    Case 4
                        styles = styles Or NumberStyles.AllowTrailingSign
                        styles = styles Or NumberStyles.AllowTrailingWhite
                End Select
            End If
        End If
        ' Without AllowDecimal a decimal separator makes the parse fail, which is how keystrokes
        ' and pastes keep fractions out.
        If Me.AllowDecimal Then
            styles = styles Or NumberStyles.AllowDecimalPoint
        End If
        Return styles
    End Function

    Private Function GetProposedText(ByVal partialText As String) As String
        ' Replaces the current selection with the new text. Example: text 1234 with SelectionStart
        ' 1, SelectionLength 2 and input 9 gives 1, 9 and 4, that is 194; with no selection it
        ' inserts at the caret.
        Dim text As String = Me.Text
        Dim selectionBegin As Integer = Me.SelectionStart
        Return ((text.Substring(0, selectionBegin) & partialText) + _
            text.Substring(selectionBegin + Me.SelectionLength))
    End Function

    ' Return the formatProvider or Current if formatProvider is not set
    Private Function GetFormatProvider() As NumberFormatInfo
        Return If(Me.FormatProvider, NumberFormatInfo.CurrentInfo)
    End Function

    Private Sub PasteClipboardText()
        Debug.Assert(Clipboard.ContainsText())
        ' Writes the proposed text through DisplayText without formatting, which may normalise it,
        ' then places the caret: after the pasted text if nothing changed, else before the text
        ' that followed the old selection if that survived at the end, else at the end. Example:
        ' pasting 007 into an empty box shows 7; the empty tail matches, so the caret goes to 1.
        Dim originalText As String = Me.Text
        Dim originalSelectionStart As Integer = Me.SelectionStart
        Dim postSelectionText As String = originalText.Substring(originalSelectionStart + Me.SelectionLength)
        Dim clipText As String = Clipboard.GetText()
        Dim expectedText As String = Me.GetProposedText(clipText)
        Me.DisplayText(expectedText, False)
        ' Determine if or where the original text was truncated.
        Dim actualText As String = MyClass.Text
        If actualText = expectedText Then
            MyClass.SelectionStart = originalSelectionStart + clipText.Length
        ElseIf actualText.EndsWith(postSelectionText) Then
            MyClass.SelectionStart = (actualText.Length - postSelectionText.Length)
        Else
            MyClass.SelectionStart = actualText.Length
        End If
    End Sub

    Private Sub PlayInvalidInputSound()
        If BeepOnInvalidInput Then
            System.Media.SystemSounds.Beep.Play()
        End If
    End Sub

    ' We parse text and when parsing is successful, we set the numeric value.
    Private Function ValidateText(ByVal text As String, ByVal allowFormatting As Boolean) As Boolean
        ' Validate the text value.
        Dim textLocal As String = text
        ' Text is acceptable if any one check passes, and all five always run. allowFormatting is
        ' False for keystrokes while focused, which lets the box go blank whatever BlankMode says
        ' and keeps group separators out of plain numbers; it is True for pastes and unfocused
        ' checks.
        Dim isBlank As Boolean = ValidateTextForBlank(textLocal, Not allowFormatting)
        Dim isNumber As Boolean = ValidateTextForNumbers(textLocal, _
            allowFormatting)
        Dim isCurrency As Boolean = ValidateTextForCurrency(textLocal, _
            allowFormatting)
        Dim isPercent As Boolean = ValidateTextForPercent(textLocal, _
            allowFormatting)
        Dim isSpecial As Boolean = ValidateTextForSpecialCases(textLocal, _
            allowFormatting)
        Dim isValid As Boolean = isBlank OrElse isNumber OrElse _
            isCurrency OrElse isPercent OrElse isSpecial
        Return isValid
    End Function


    Private Function ValidateTextForBlank(ByVal text As String, _
        ByVal ignoreBlankMode As Boolean) As Boolean
        Return ((text = String.Empty) AndAlso _
            (ignoreBlankMode OrElse (Me.BlankMode = BlankModes.Accept)))
    End Function

    Private Function ValidateTextForCurrency(ByVal text As String, ByVal allowFormatting As Boolean) As Boolean
        ' Confirm whether text contains the currency symbol.
        Dim provider As NumberFormatInfo = GetFormatProvider()
        Dim symbol As String = provider.CurrencySymbol
        Dim number As Decimal = Nothing
        ' Requires the currency symbol and a successful parse, then compares the layout with the
        ' provider's template. Example with symbol $ and CurrencyPositivePattern 0 ($n): in $5 the
        ' symbol precedes the first digit as in the template, so it passes, while 5$ fails.
        Dim containsCurrencySymbol As Boolean = text.Contains(symbol)
        If containsCurrencySymbol Then
            containsCurrencySymbol = Decimal.TryParse(text, _
                GetNumberStyles(allowFormatting, True, False), provider, _
                number)
        End If

        ' Confirm whether the symbol is in the correct location.
        If containsCurrencySymbol Then
            Dim pattern As String = GetCurrencyPattern(number)
            Dim expectedSymbolIndex As Integer = pattern.IndexOf(symbol)
            Dim expectedNumberIndex As Integer = pattern.IndexOf("n"c)
            Dim actualSymbolIndex As Integer = text.IndexOf(symbol)
            Dim numbers As String = "1234567890"
            Dim separators As String = provider.CurrencyGroupSeparator & provider.CurrencyDecimalSeparator
            ' The number is taken to start at the first digit, group separator or decimal
            ' separator in the text.
            Dim actualNumberIndex As Integer = text.IndexOfAny((numbers & separators).ToCharArray())
            containsCurrencySymbol = (((expectedSymbolIndex < expectedNumberIndex) = _
                (actualSymbolIndex < actualNumberIndex)))
            ' For negatives the sign must sit on the same side of the symbol as in the template:
            ' with pattern 1 (-$n), -$5 passes and $-5 fails.
            If containsCurrencySymbol AndAlso (number < 0) Then
                If pattern.Contains("-") Then
                    Dim expectedSignIndex As Integer = pattern.IndexOf("-"c)
                    Dim actualSignIndex As Integer = text.IndexOf(provider.NegativeSign)
                    containsCurrencySymbol = (((expectedSymbolIndex < expectedSignIndex) = _
                        (actualSymbolIndex < actualSignIndex)))
                End If
            End If
        End If
        Return containsCurrencySymbol
    End Function

    Private Function ValidateTextForPercent(ByVal text As String, _
        ByVal allowFormatting As Boolean) As Boolean
        ' Confirm whether text contains a percent symbol.
        Dim provider As NumberFormatInfo = GetFormatProvider()
        Dim symbol As String = provider.PercentSymbol
        Dim number As Decimal = Nothing
        ' Looks for the percent symbol, then the per-mille symbol. The symbol is stripped and the
        ' rest parsed with thousands allowed; dividing by 100 or 1000 keeps the sign, which alone
        ' picks the positive or negative template. A failed parse leaves 0, choosing the positive
        ' template, and does not by itself fail the check.
        Dim containsPercentSymbol As Boolean = text.Contains(symbol)
        If Not containsPercentSymbol Then
            symbol = provider.PerMilleSymbol
            containsPercentSymbol = text.Contains(symbol)
        End If
        If containsPercentSymbol Then
            Dim multiplor As Decimal = 100
            If symbol = provider.PerMilleSymbol Then
                multiplor = 1000
            End If
            Dim buffer As String = text
            If buffer.Contains(symbol) Then
                buffer = buffer.Replace(symbol, "")
            End If
            If Decimal.TryParse(buffer.Trim(), GetNumberStyles(True, False, True), provider, number) Then
                number /= multiplor
            End If
        End If
        ' Confirm whether the symbol is in the correct location.
        If containsPercentSymbol Then
            ' Same symbol, number and sign placement test as for currency; with symbol % and
            ' PercentPositivePattern 1 (n%), 50% passes and %50 fails.
            Dim pattern As String = GetPercentPattern(number)
            Dim expectedSymbolIndex As Integer = pattern.IndexOf(symbol)
            Dim expectedNumberIndex As Integer = pattern.IndexOf("n"c)
            Dim actualSymbolIndex As Integer = text.IndexOf(symbol)
            Dim numbers As String = "1234567890"
            Dim separators As String = provider.PercentGroupSeparator & provider.PercentDecimalSeparator
            Dim actualNumberIndex As Integer = text.IndexOfAny((numbers & separators).ToCharArray())
            containsPercentSymbol = (((expectedSymbolIndex < expectedNumberIndex) = (actualSymbolIndex < actualNumberIndex)))
            If containsPercentSymbol AndAlso (number < 0) Then
                If pattern.Contains("-") Then
                    Dim expectedSignIndex As Integer = pattern.IndexOf("-"c)
                    Dim actualSignIndex As Integer = text.IndexOf(provider.NegativeSign)
                    containsPercentSymbol = (((expectedSymbolIndex < expectedSignIndex) = (actualSymbolIndex < actualSignIndex)))
                End If
            End If
        End If
        Return containsPercentSymbol
    End Function

    Private Function ValidateTextForNumbers(ByVal text As String, _
        ByVal allowFormatting As Boolean) As Boolean
        Dim textLocal As String = text
        ' Plain number check using only the number styles, so currency and percent symbols make it
        ' fail.
        Dim numberStyles As NumberStyles = GetNumberStyles(allowFormatting, False, False)
        Dim numberFormatProvider As NumberFormatInfo = GetFormatProvider()
        Dim number As Decimal = Nothing
        Return Decimal.TryParse(textLocal, numberStyles, numberFormatProvider, number)
    End Function

    ' An application should validate for these before using validateTextForNumbers
    ' Handles: "-"; "."; "-."
    Private Function ValidateTextForSpecialCases(ByVal text As String, ByVal allowFormatting As Boolean) As Boolean
        ' Allow certain special cases when the user is editing.
        Dim provider As NumberFormatInfo = GetFormatProvider()
        Dim negativeSign As String = provider.NegativeSign
        Dim currencySymbol As String = provider.CurrencySymbol
        Dim percentSymbol As String = provider.PercentSymbol

        Dim numberDecimalSeparator As String = provider.NumberDecimalSeparator
        Dim currencyDecimalSeparator As String = provider.CurrencyDecimalSeparator
        Dim percentDecimalSeparator As String = provider.PercentDecimalSeparator

        ' Lists partial entries that do not parse yet must be typeable on the way to a number, and
        ' matches the whole text exactly against them. With negatives and decimals on, -, the
        ' decimal separator and - followed by it are accepted; with formatting on, bare currency
        ' and percent symbols and the opening forms of each negative pattern are added.
        Dim specialCases As New System.Collections.Generic.List(Of String)()
        ' The possible combinations allow us to move from state to state and back.
        If _allowNegative AndAlso _allowDecimal Then
            specialCases.AddRange(New String() {negativeSign, numberDecimalSeparator, negativeSign & numberDecimalSeparator})
        ElseIf _allowNegative AndAlso Not _allowDecimal Then
            specialCases.Add(negativeSign)
        ElseIf Not _allowNegative AndAlso _allowDecimal Then
            specialCases.Add(numberDecimalSeparator)
        End If
        ' If currency and/or percent formmating is allowed, then special cases include the currency
        ' or percent symbol and decimal separator.
        If allowFormatting Then
            specialCases.AddRange(New String() {currencySymbol, currencySymbol & currencyDecimalSeparator})
            specialCases.AddRange(New String() {percentSymbol, percentDecimalSeparator & percentSymbol})
            ' Need to handle negative sign movement if the number format allows negative numbers
            If _allowNegative Then
                specialCases.AddRange(New String() {negativeSign & numberDecimalSeparator, negativeSign & currencySymbol, negativeSign & currencySymbol & currencyDecimalSeparator, negativeSign & percentSymbol, negativeSign & percentDecimalSeparator & percentSymbol})
                ' Need to specialize special cases for current format
                Select Case provider.NumberNegativePattern
                    ' Each pattern number adds the prefixes its negative form passes through;
                    ' NumberNegativePattern 0 adds () so an empty pair of parentheses can be typed
                    ' before the digits.
                    Case 0
                        specialCases.AddRange(New String() {"()", "(" + numberDecimalSeparator + ")"})
                    Case 2
                        specialCases.AddRange(New String() {negativeSign & " ", negativeSign & " " & numberDecimalSeparator})
                    Case 3
                        specialCases.Add(numberDecimalSeparator & negativeSign)
                    Case 4
                        specialCases.AddRange(New String() {" " & negativeSign, numberDecimalSeparator & " " & negativeSign})
                End Select
                ' Need to specialize special cases for current format
                Select Case provider.CurrencyNegativePattern
                    Case 0
                        specialCases.AddRange(New String() {"(" & currencySymbol & ")", "(" & currencySymbol & currencyDecimalSeparator & ")"})
                    Case 1
                        specialCases.AddRange(New String() {negativeSign & currencySymbol, negativeSign & currencySymbol & currencyDecimalSeparator})
                    Case 2
                        specialCases.AddRange(New String() {currencySymbol & negativeSign, currencySymbol & negativeSign & currencyDecimalSeparator})
                    Case 3
                        specialCases.AddRange(New String() {currencySymbol & negativeSign, currencySymbol & currencyDecimalSeparator & negativeSign})
                    Case 4
                        specialCases.AddRange(New String() {"(" & currencySymbol & ")", "(" & currencyDecimalSeparator & currencySymbol & ")"})
                    Case 5
                        specialCases.AddRange(New String() {negativeSign & currencySymbol, negativeSign & currencyDecimalSeparator & currencySymbol})
                    Case 6
                        specialCases.AddRange(New String() {negativeSign & currencySymbol, currencyDecimalSeparator & negativeSign & currencySymbol})
                    Case 7
                        specialCases.AddRange(New String() {currencySymbol & negativeSign, currencyDecimalSeparator & currencySymbol & negativeSign})
                    Case 8
                        specialCases.AddRange(New String() {negativeSign & " " & currencySymbol, negativeSign & currencyDecimalSeparator & " " & currencySymbol})
                    Case 9
                        specialCases.AddRange(New String() {negativeSign & currencySymbol, negativeSign & currencySymbol & " " & currencyDecimalSeparator})
                    Case 10
                        specialCases.AddRange(New String() {currencySymbol & negativeSign, currencyDecimalSeparator & " " & currencySymbol & negativeSign})
                    Case 11
                        specialCases.AddRange(New String() {currencySymbol & " " & negativeSign, currencySymbol & " " & currencyDecimalSeparator & negativeSign})
                    Case 12
                        specialCases.AddRange(New String() {currencySymbol & " " & negativeSign, currencySymbol & " " & negativeSign & currencyDecimalSeparator})
                    Case 13
                        specialCases.AddRange(New String() {negativeSign & " " & currencySymbol, currencyDecimalSeparator & negativeSign & " " & currencySymbol})
                    Case 14
                        specialCases.AddRange(New String() {"(" & currencySymbol & ")", "(" & currencySymbol & " " & currencyDecimalSeparator & ")"})
                    Case 15
                        specialCases.AddRange(New String() {"(" & currencySymbol & ")", "(" & currencyDecimalSeparator & " " & currencySymbol & ")"})
                End Select
                ' Need to specialize special cases for current format
                Select Case provider.PercentNegativePattern
                    Case 0
                        specialCases.AddRange(New String() {negativeSign & " " & percentSymbol, negativeSign & percentDecimalSeparator & " " & percentSymbol})
                    Case 1
                        specialCases.AddRange(New String() {negativeSign & percentSymbol, negativeSign & percentDecimalSeparator & percentSymbol})
                    Case 2
                        specialCases.AddRange(New String() {negativeSign & percentSymbol, negativeSign & percentSymbol & percentDecimalSeparator})
                    Case 3
                        specialCases.AddRange(New String() {percentSymbol & negativeSign, percentSymbol & negativeSign & percentDecimalSeparator})
                    Case 4
                        specialCases.AddRange(New String() {percentSymbol & negativeSign, percentSymbol & percentDecimalSeparator & negativeSign})
                    Case 5
                        specialCases.AddRange(New String() {negativeSign & percentSymbol, percentDecimalSeparator & negativeSign & percentSymbol})
                    Case 6
                        specialCases.AddRange(New String() {percentSymbol & negativeSign, percentDecimalSeparator & percentSymbol & negativeSign})
                    Case 7
                        specialCases.AddRange(New String() {negativeSign & percentSymbol, negativeSign & percentSymbol & " " & percentDecimalSeparator})
                    Case 8
                        specialCases.AddRange(New String() {percentSymbol & negativeSign, percentDecimalSeparator & " " & percentSymbol & negativeSign})
                    Case 9
                        specialCases.AddRange(New String() {percentSymbol & " " & negativeSign, percentSymbol & " " & percentDecimalSeparator & negativeSign})
                    Case 10
                        specialCases.AddRange(New String() {percentSymbol & " " & negativeSign, percentSymbol & " " & negativeSign & percentDecimalSeparator})
                    Case 11
                        specialCases.AddRange(New String() {negativeSign & " " & percentSymbol, percentDecimalSeparator & negativeSign & " " & percentSymbol})
                End Select
            End If
        End If
        ' Check whether the text matches a special case and return the result.
        Return specialCases.Contains(text)
    End Function

    Private Function ValidateNumber(ByVal number As Nullable(Of Decimal)) As Boolean
        Dim returnVar As Boolean
        ' Checks a value set in code: negatives need AllowNegative and fractions need
        ' AllowDecimal; 2.5 truncates to 2, so with AllowDecimal off it is refused. The range is
        ' not checked here, and any refusal beeps.
        If number IsNot Nothing Then
            ' Reject values violating negative or decimal point. Range checks are
            ' performed elsewhere.
            Dim valueLocal As Decimal = number.Value
            returnVar = (valueLocal >= 0 OrElse AllowNegative) AndAlso _
                   (valueLocal = Decimal.Truncate(valueLocal) OrElse AllowDecimal)

        Else
            ' Blank values are handled by the blank mode setting
            returnVar = (Me.BlankMode = BlankModes.Accept)
        End If

        If Not returnVar Then
            PlayInvalidInputSound()
        End If
        Return returnVar
    End Function

    Private Function ValidatePartialText(ByVal partialText As String) As Boolean
        ' Validate the potential input.
        Dim proposed = GetProposedText(partialText)
        ' Focused typing validates without formatting, so group separators are refused and blank
        ' is always allowed; InvalidKey carries the proposed text.
        Dim validText As Boolean = ValidateText(GetProposedText(partialText), Not Me.Focused)
        If Not validText And SendEventOnInvalidKey Then OnInvalidKey(Me, New InvalidKeyEventArgs(proposed))

        Return validText
    End Function

    Private Function ValidatePastedText() As Boolean
        ' Validate the potential input.
        Dim proposed As String = GetProposedText(Clipboard.GetText())
        ' Pastes are always checked with formatting allowed, so pasted text may carry group
        ' separators and currency or percent symbols, and blank is accepted only under BlankMode
        ' Accept.
        Dim validText As Boolean = ValidateText(GetProposedText(Clipboard.GetText()), True)
        If Not validText And SendEventOnInvalidPaste Then OnInvalidPaste(Me, New InvalidPasteEventArgs(proposed))
        Return validText
    End Function

    Private Sub ValueUnsets()
        ' Raises and clears whatever change events a setter left pending, for the cases where its
        ' text write produced no TextChanged and OnTextChanged could not do it.
        If nullableValueSet Then
            OnNullableValueChanged(EventArgs.Empty)
            nullableValueSet = False
        End If
        If valueSet Then
            OnValueChanged(EventArgs.Empty)
            valueSet = False
        End If
    End Sub

End Class
