Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

''' <summary>The message dialog of the author's programs.</summary>
Public Module Module_Komunikat

    ''' <summary>The dialog now open (Nothing when none), so a test can read or close it.</summary>
    Public Okno_Komunikatu As JK_Form_Komunikat

    ''' <summary>
    ''' Shows a modal message: title, text (a leading "||" is markup and is dropped), background, icon and up to three
    ''' buttons (1 => OK, 2 => Cancel, 3 => Ignore). Button 1 is always there ("OK" when its text is empty), buttons 2
    ''' and 3 only when they have a text or an icon. Zamknij_Po_Sekundach > 0 closes it by itself with
    ''' Domyslna_Odpowiedz.
    ''' </summary>
    Public Function JK_Komunikat(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tekst As String,
                                 Optional Przycisk1_Tekst As String = "", Optional Przycisk1_Ikona As _Button_Ikona = _Button_Ikona.OK,
                                 Optional Przycisk2_Tekst As String = "", Optional Przycisk2_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional Na_Wierzchu As Boolean = True, Optional Zamknij_Po_Sekundach As Integer = -1,
                                 Optional Domyslna_Odpowiedz As DialogResult = DialogResult.OK, Optional Szerokosc As Integer = -1,
                                 Optional Przycisk3_Tekst As String = "", Optional Przycisk3_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional Wlasciciel As Form = Nothing) As DialogResult
        ' A Nothing text becomes empty so StartsWith cannot throw. Only one leading pair is
        ' dropped, so "||Uwaga" shows "Uwaga" and "||||x" shows "||x".
        Tekst = If(Tekst, "")
        If Tekst.StartsWith("||") Then Tekst = Tekst.Substring(2)

        ' Using disposes the form once ShowDialog returns, and the form's Dispose override then
        ' disposes its timer too.
        Using Okno As New JK_Form_Komunikat
            ' Ustaw must run before the buttons are set, because it gives the form its ClientSize
            ' and Ustaw_Przycisk aligns the buttons to that width.
            Okno.Ustaw(Tlo, Ikona, If(Tytul, ""), Tekst, Szerokosc)
            Okno.Ustaw_Przycisk(Okno.Przycisk1, If(Przycisk1_Tekst = "", "OK", Przycisk1_Tekst), True)
            ' An icon alone is enough to show button 2, which is then labelled "Anuluj". The icon
            ' values only decide visibility here and are not passed to the form.
            Okno.Ustaw_Przycisk(Okno.Przycisk2, If(Przycisk2_Tekst = "", "Anuluj", Przycisk2_Tekst), Przycisk2_Tekst <> "" OrElse Przycisk2_Ikona <> _Button_Ikona.Brak)
            Okno.Ustaw_Przycisk(Okno.Przycisk3, If(Przycisk3_Tekst = "", "Pomiń", Przycisk3_Tekst), Przycisk3_Tekst <> "" OrElse Przycisk3_Ikona <> _Button_Ikona.Brak)
            Okno.TopMost = Na_Wierzchu
            Okno.Domyslna_Odpowiedz = Domyslna_Odpowiedz
            ' A value of zero or less leaves the timer off. For example, 5 gives an Interval of
            ' 5000 ms, and the Tick handler then closes the dialog with Domyslna_Odpowiedz.
            If Zamknij_Po_Sekundach > 0 Then
                Okno.Zegar.Interval = Zamknij_Po_Sekundach * 1000
                Okno.Zegar.Enabled = True
            End If
            ' The field is set before ShowDialog blocks, so code running while the dialog is open
            ' can reach the window.
            Okno_Komunikatu = Okno
            Try
                ' Passing a disposed owner to ShowDialog would throw, so such an owner is treated
                ' as no owner.
                If Wlasciciel IsNot Nothing AndAlso Not Wlasciciel.IsDisposed Then
                    Return Okno.ShowDialog(Wlasciciel)
                Else
                    Return Okno.ShowDialog()
                End If
            Finally
                ' Finally clears the field even when ShowDialog throws.
                Okno_Komunikatu = Nothing
            End Try
        End Using
    End Function

End Module

''' <summary>The form of JK_Komunikat: icon, read-only text box TB_Tekst and buttons Przycisk1..3.</summary>
Public Class JK_Form_Komunikat
    Inherits Form

    Public PB_Ikona As New PictureBox
    Public TB_Tekst As New TextBox
    Public Linia As New Label
    Public Przycisk1 As New Button
    Public Przycisk2 As New Button
    Public Przycisk3 As New Button
    ''' <summary>
    ''' WithEvents is what lets Zegar_Tick use Handles Zegar.Tick.
    ''' </summary>
    Public WithEvents Zegar As New Timer
    Public Domyslna_Odpowiedz As DialogResult = DialogResult.OK

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Font = New Font("Microsoft Sans Serif", 9.0!)

        ' The icon takes x 16 to 48. The text starts at 64 when the icon is shown, which leaves a
        ' 16-pixel gap.
        PB_Ikona.SetBounds(16, 16, 32, 32)
        PB_Ikona.SizeMode = PictureBoxSizeMode.StretchImage
        TB_Tekst.Multiline = True
        TB_Tekst.ReadOnly = True
        TB_Tekst.BorderStyle = BorderStyle.None
        TB_Tekst.TabStop = False
        Linia.BorderStyle = BorderStyle.Fixed3D
        Linia.Visible = False

        ' A button with a DialogResult closes the modal form with that value when clicked.
        Przycisk1.DialogResult = DialogResult.OK
        Przycisk2.DialogResult = DialogResult.Cancel
        Przycisk3.DialogResult = DialogResult.Ignore
        Przycisk1.Name = "Przycisk1" : Przycisk2.Name = "Przycisk2" : Przycisk3.Name = "Przycisk3"
        Controls.AddRange(New Control() {PB_Ikona, TB_Tekst, Linia, Przycisk1, Przycisk2, Przycisk3})
        ' Enter clicks button 1, unless another button has the focus.
        AcceptButton = Przycisk1
    End Sub

    ''' <summary>Sets the look and lays out the text; the width is Szerokosc when it is above 0.</summary>
    Public Sub Ustaw(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tekst As String, Szerokosc As Integer)
        Text = If(Tytul <> "", Tytul, "Komunikat")
        BackColor = Kolor_Tla(Tlo)
        TB_Tekst.BackColor = BackColor
        ' When Ikona_Systemowa gives Nothing, the picture is hidden and the text moves left to x
        ' 16.
        Dim Ik As Icon = Ikona_Systemowa(Ikona)
        PB_Ikona.Visible = Ik IsNot Nothing
        If Ik IsNot Nothing Then PB_Ikona.Image = Ik.ToBitmap()
        Linia.Visible = (Tlo = _Tlo.Szare_Z_Linia)

        ' CRLF and bare CR are first turned into LF, so no CRLF is doubled, and every LF then
        ' becomes CRLF, the break a multiline TextBox shows. For example, "a\nb\rc" becomes
        ' "a\r\nb\r\nc".
        TB_Tekst.Text = Tekst.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
        ' With the default 420 and an icon, the text is 420-64-16 = 340 wide; without an icon it
        ' is 388.
        Dim Szer As Integer = If(Szerokosc > 0, Szerokosc, 420)
        Dim Lewo As Integer = If(Ik IsNot Nothing, 64, 16)
        Dim Szer_Tekstu As Integer = Szer - Lewo - 16
        ' The added space makes a text that ends in a line break still count its last, empty line.
        Dim Rozmiar As Size = TextRenderer.MeasureText(TB_Tekst.Text & " ", TB_Tekst.Font, New Size(Szer_Tekstu, 0), TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl)
        ' The height is the measured height plus 8, kept between 32 and 480. A measured 100 gives
        ' 108; a measured 600 gives 480 with a vertical scroll bar.
        Dim Wys_Tekstu As Integer = Math.Max(32, Math.Min(Rozmiar.Height + 8, 480))
        If Rozmiar.Height + 8 > 480 Then TB_Tekst.ScrollBars = ScrollBars.Vertical
        TB_Tekst.SetBounds(Lewo, 16, Szer_Tekstu, Wys_Tekstu)

        Dim Y As Integer = TB_Tekst.Bottom + 12
        Linia.SetBounds(8, Y - 6, Szer - 16, 2)
        ClientSize = New Size(Szer, Y + 40)
        For Each P As Button In {Przycisk1, Przycisk2, Przycisk3}
            ' Only the row is set here; Ustaw_Przycisk sets each button's left edge and width.
            P.SetBounds(0, Y, 90, 28)
        Next
    End Sub

    ''' <summary>Sets a button's text and visibility and lines the visible buttons up on the right.</summary>
    Public Sub Ustaw_Przycisk(Przycisk As Button, Tekst As String, Widoczny As Boolean)
        Przycisk.Text = Tekst
        Przycisk.Visible = Widoczny
        Przycisk.Tag = Widoczny ' Visible reads False until the form is shown
        ' Every call lays out all visible buttons again, from right to left. At width 420 with
        ' three 90-wide buttons, Przycisk3 goes at 318, Przycisk2 at 220 and Przycisk1 at 122.
        Dim X As Integer = ClientSize.Width - 12
        For Each P As Button In {Przycisk3, Przycisk2, Przycisk1}
            If Equals(P.Tag, True) Then
                P.Width = Math.Max(90, TextRenderer.MeasureText(P.Text, P.Font).Width + 20)
                X -= P.Width
                P.Left = X
                X -= 8
            End If
        Next
        ' Esc clicks button 2 (Cancel) when it is shown, else button 1, which returns OK.
        CancelButton = If(Equals(Przycisk2.Tag, True), Przycisk2, Przycisk1)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Visible can be trusted here because the form is already shown. A requested default whose
        ' button is hidden falls back to button 1.
        Dim Domyslny As Button = Przycisk1
        If Domyslna_Odpowiedz = DialogResult.Cancel AndAlso Przycisk2.Visible Then Domyslny = Przycisk2
        If Domyslna_Odpowiedz = DialogResult.Ignore AndAlso Przycisk3.Visible Then Domyslny = Przycisk3
        Domyslny.Focus()
    End Sub

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        ' The timer is switched off first so it fires once. Setting DialogResult on a modal form
        ' closes it.
        Zegar.Enabled = False
        DialogResult = Domyslna_Odpowiedz
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Zegar.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
