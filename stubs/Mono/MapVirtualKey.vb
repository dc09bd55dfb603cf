' Stand-in for user32.dll's MapVirtualKey, which Mono lacks (every key pressed in the date box
' would throw EntryPointNotFoundException), compiled into the add-in as a part of
' MyDateTimePicker's masked box. It answers map type 2 only, the one the box asks for: the
' unshifted character a virtual-key code types, or 0 for a key that types none.
Partial Class MyDateTimePicker
    Partial Class DateTimePickerMaskedTextBox

        Private Shared Function MapVirtualKey(ByVal uCode As Integer, ByVal nMapType As Integer) As Integer
            Dim key As Keys = CType(uCode, Keys)
            Select Case key
                Case Keys.D0 To Keys.D9, Keys.A To Keys.Z, Keys.Space
                    Return uCode
                Case Keys.NumPad0 To Keys.NumPad9
                    Return AscW("0"c) + (key - Keys.NumPad0)
                Case Keys.Multiply
                    Return AscW("*"c)
                Case Keys.Add
                    Return AscW("+"c)
                Case Keys.Subtract, Keys.OemMinus
                    Return AscW("-"c)
                Case Keys.Decimal, Keys.OemPeriod
                    Return AscW("."c)
                Case Keys.Divide, Keys.OemQuestion
                    Return AscW("/"c)
                Case Keys.Oemcomma
                    Return AscW(","c)
                Case Keys.Oemplus
                    Return AscW("="c)
                Case Keys.OemSemicolon
                    Return AscW(";"c)
                Case Keys.Oemtilde
                    Return AscW("`"c)
                Case Keys.OemOpenBrackets
                    Return AscW("["c)
                Case Keys.OemPipe
                    Return AscW("\"c)
                Case Keys.OemCloseBrackets
                    Return AscW("]"c)
                Case Keys.OemQuotes
                    Return AscW("'"c)
                Case Else
                    Return 0
            End Select
        End Function

    End Class
End Class
