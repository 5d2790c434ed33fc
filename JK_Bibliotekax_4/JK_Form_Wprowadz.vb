''' <summary>Input dialog: a prompt (Label, sizes itself to its text), a TextBox and OK / Anuluj.</summary>
Public Class JK_Form_Wprowadz
    Inherits Form

    Public Label As New Label
    Public TextBox As New TextBox
    Public Button_OK As New Button
    Public Button_Anuluj As New Button

    Public Sub New()
        ' Ustaw_Dialog gives the buttons their DialogResult, so clicking either button, or
        ' pressing Enter or Esc, closes ShowDialog with OK or Cancel.
        Ustaw_Dialog(Me, "Wprowadź wartość", Button_OK, Button_Anuluj)
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(340, 110)

        Label.AutoSize = True
        Label.Location = New Point(12, 12)
        Label.Text = "Wartość:"
        Controls.AddRange(New Control() {Label, TextBox, Button_OK, Button_Anuluj})
        ' Lays the form out for the default prompt. OnLoad does it again after the caller has
        ' changed Label.Text.
        Rozmiesc()
    End Sub

    ''' <summary>Puts the text box under the prompt and the buttons under the text box.</summary>
    Private Sub Rozmiesc()
        ' The width only grows. Example: a prompt ending at x = 400 gives Szer = 412, while a
        ' short prompt keeps the current 340.
        Dim Szer As Integer = Math.Max(ClientSize.Width, Label.Right + 12)
        ' Example: the label's bottom at 25 and a 20-pixel text box give Y = 65. The height then
        ' stays max(110, 65 + 26 + 12) = 110.
        Dim Y As Integer = Label.Bottom + 8 + TextBox.Height + 12
        ClientSize = New Size(Szer, Math.Max(ClientSize.Height, Y + Button_OK.Height + 12))
        TextBox.SetBounds(12, Label.Bottom + 8, Szer - 24, TextBox.Height)
        Button_Anuluj.Location = New Point(Szer - 12 - Button_Anuluj.Width, Y)
        Button_OK.Location = New Point(Button_Anuluj.Left - 8 - Button_OK.Width, Y)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        Rozmiesc()
        MyBase.OnLoad(e)
        ' Selecting after the base OnLoad means any preset text is replaced as soon as the user
        ' types.
        TextBox.SelectAll()
    End Sub

End Class

''' <summary>Date dialog: a prompt Label_Grupy, DateTimePicker1 and OK / Anuluj.</summary>
Public Class JK_Form_Wprowadz_Data
    Inherits Form

    Public Label_Grupy As New Label
    Public DateTimePicker1 As New DateTimePicker
    Public Button_OK As New Button
    Public Button_Anuluj As New Button

    Public Sub New()
        Ustaw_Dialog(Me, "Wprowadź datę", Button_OK, Button_Anuluj)
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 110)

        Label_Grupy.AutoSize = True
        Label_Grupy.Location = New Point(12, 12)
        Label_Grupy.Text = "Data:"
        DateTimePicker1.Format = DateTimePickerFormat.Short
        ' The fixed positions fit the 300-pixel width: Anuluj ends at 203 + 85 = 288, which leaves
        ' a 12-pixel margin.
        DateTimePicker1.SetBounds(12, 36, 276, 22)
        Button_Anuluj.Location = New Point(203, 72)
        Button_OK.Location = New Point(110, 72)
        Controls.AddRange(New Control() {Label_Grupy, DateTimePicker1, Button_OK, Button_Anuluj})
    End Sub

End Class

''' <summary>What the library's small dialogs share: a fixed frame, the title, and OK / Anuluj answering the dialog.</summary>
Friend Module Okna_Dialogowe

    Friend Sub Ustaw_Dialog(Okno As Form, Tytul As String, OK As Button, Anuluj As Button)
        Okno.Text = Tytul
        Okno.FormBorderStyle = FormBorderStyle.FixedDialog
        Okno.MaximizeBox = False
        Okno.MinimizeBox = False
        OK.Text = "OK"
        OK.DialogResult = DialogResult.OK
        OK.Size = New Size(85, 26)
        Anuluj.Text = "Anuluj"
        Anuluj.DialogResult = DialogResult.Cancel
        Anuluj.Size = New Size(85, 26)
        Okno.AcceptButton = OK
        Okno.CancelButton = Anuluj
    End Sub

End Module
