''' <summary>The import log window: a non-modal form with the lines an import writes.</summary>
Public Module Module_Form_Status

    ''' <summary>The log window (Nothing until the first line; made again when it was closed).</summary>
    Public Okno_Statusu As JK_Form_Status

    ''' <summary>
    ''' Appends Opis as a line. A leading "#P" (warning, orange), "#C" (error, red) or "#Z" (done, green) picks the colour
    ''' and is not shown. Wyczysc clears the window first, a non-empty Tytul becomes its title, Pogrubienie writes the line
    ''' in bold and Ukryj hides the window (the line is still written).
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Opis As String, Wyczysc As Boolean, Tytul As String, Pogrubienie As Boolean, Ukryj As Boolean)
        If Okno_Statusu Is Nothing OrElse Okno_Statusu.IsDisposed Then Okno_Statusu = New JK_Form_Status
        Dim RTB As RichTextBox = Okno_Statusu.RTB_Opis
        Opis = If(Opis, "")

        Dim Kolor As Color = Color.Black
        Select Case Left(Opis, 2)
            Case "#P" : Kolor = Color.DarkOrange
            Case "#C" : Kolor = Color.Red
            Case "#Z" : Kolor = Color.Green
        End Select
        If Kolor <> Color.Black Then Opis = Opis.Substring(2)

        If Wyczysc Then RTB.Clear()
        If Tytul <> "" Then Okno_Statusu.Text = Tytul

        RTB.SelectionStart = RTB.TextLength
        RTB.SelectionLength = 0
        RTB.SelectionColor = Kolor
        RTB.SelectionFont = New Font(RTB.Font, If(Pogrubienie, FontStyle.Bold, FontStyle.Regular))
        RTB.AppendText(Opis & vbLf)
        RTB.SelectionStart = RTB.TextLength
        RTB.ScrollToCaret()

        If Ukryj Then
            Okno_Statusu.Hide()
        ElseIf Not Okno_Statusu.Visible Then
            Okno_Statusu.Show()
        End If
        RTB.Update()
    End Sub

End Module

''' <summary>The log window of Form_Status_Dodaj_Opis; RTB_Opis holds the lines.</summary>
Public Class JK_Form_Status
    Inherits Form

    Public RTB_Opis As New RichTextBox

    Public Sub New()
        Text = "Przebieg importu"
        ClientSize = New Size(600, 400)
        StartPosition = FormStartPosition.CenterScreen
        RTB_Opis.Dock = DockStyle.Fill
        RTB_Opis.ReadOnly = True
        RTB_Opis.BackColor = Color.White
        RTB_Opis.Font = New Font("Microsoft Sans Serif", 9.0!)
        Controls.Add(RTB_Opis)
    End Sub

End Class
