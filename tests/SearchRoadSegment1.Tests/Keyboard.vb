Imports System.Reflection
Imports System.Windows.Forms

''' <summary>Sends a control the window messages that the keyboard and a paste would.</summary>
Friend Module Keyboard

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_PASTE As Integer = &H302

    Private Sub Send(ByVal control As Control, ByVal msg As Integer, ByVal wParam As Integer)
        Dim args As Object() = {Message.Create(control.Handle, msg, New IntPtr(wParam), IntPtr.Zero)}
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, args)
    End Sub

    Private Function KeyOf(ByVal c As Char) As Keys
        Select Case c
            Case "."c : Return Keys.OemPeriod
            Case ","c : Return Keys.Oemcomma
            Case "-"c : Return Keys.OemMinus
            Case "/"c : Return Keys.OemQuestion
            Case Else : Return CType(AscW(Char.ToUpperInvariant(c)), Keys)
        End Select
    End Function

    Public Sub Type(ByVal control As Control, ByVal text As String)
        For Each c As Char In text
            Send(control, WM_KEYDOWN, KeyOf(c))
            Send(control, WM_CHAR, AscW(c))
            Send(control, WM_KEYUP, KeyOf(c))
        Next
    End Sub

    Public Sub Press(ByVal control As Control, ByVal key As Keys)
        Send(control, WM_KEYDOWN, key)
        Send(control, WM_KEYUP, key)
    End Sub

    Public Sub Paste(ByVal control As Control, ByVal text As String)
        Clipboard.SetText(text)
        Send(control, WM_PASTE, 0)
    End Sub

End Module

''' <summary>A shown form holding a control under test and a text box to move the focus to.</summary>
Friend Class TestForm
    Inherits Form

    Private ReadOnly m_Other As New TextBox With {.Top = 60}

    Public Sub New(ByVal control As Control)
        Controls.Add(control)
        Controls.Add(m_Other)
        Show()
        Activate()
    End Sub

    ''' <summary>Moves the focus away, as a user leaving the control does.</summary>
    Public Sub LeaveControl()
        m_Other.Focus()
    End Sub
End Class
