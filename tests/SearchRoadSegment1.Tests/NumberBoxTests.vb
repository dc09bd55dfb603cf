Imports System.Windows.Forms
Imports Xunit

Public Class NumberBoxTests

    ''' <summary>Types keys into the box as the edit control does: a key the box does not handle is inserted.</summary>
    Private Class TypedNumberBox
        Inherits NumberBox

        Public Sub Type(ByVal keys As String)
            For Each key As Char In keys
                Dim e As New KeyPressEventArgs(key)
                OnKeyPress(e)
                If Not e.Handled Then SelectedText = key
            Next
        End Sub
    End Class

    <Fact>
    Public Sub ARefusedKeyRaisesInvalidKeyAndLeavesTheText()
        Using box As New TypedNumberBox With {.BeepOnInvalidInput = False}
            Dim refused As InvalidKeyEventArgs = Nothing
            AddHandler box.InvalidKey, Sub(sender, e) refused = e
            box.Type("12")
            box.Type("x")
            Assert.Equal("12", box.Text)
            Assert.Equal(12D, box.Value)
            Assert.NotNull(refused)
            Assert.Equal("12x", refused.ProposedText)
        End Using
    End Sub

End Class
