' Example: one MyDateTimePicker and a label that shows its Value whenever it changes. Type a
' date into the picker and press Tab.
Imports System.Windows.Forms
Imports SearchRoadSegment1

Public Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim form As New Form With {.Text = "MyDateTimePicker example", .Width = 320, .Height = 140}
        Dim picker As New MyDateTimePicker With {.Left = 10, .Top = 10, .Width = 200}
        Dim label As New Label With {.Left = 10, .Top = 50, .Width = 280, .Text = "Value: (blank)"}
        AddHandler picker.ValueChanged,
            Sub(sender, e) label.Text = "Value: " & If(picker.Value = Date.MinValue, "(blank)", picker.Value.ToString("yyyy-MM-dd"))
        form.Controls.Add(picker)
        form.Controls.Add(label)
        Application.Run(form)
    End Sub

End Module
