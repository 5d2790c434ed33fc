' Event handlers here switch the import type (Dodatki, Atrybuty, Stawki, Zestawienia, Diety) and
' the data source (4Trans, SuperTacho, TSR). Each handler persists the choice through JK_Rejestry,
' empties the grid and TextBox1, and disables saving and mapping. The _Load flag keeps these
' handlers from reacting while the form sets its radio buttons during loading. Choosing TSR forces
' the Dodatki type and disables the Czas and Nieobecnosci options, and choosing 4Trans or
' SuperTacho re-enables them.
Imports JK_Import_KiP_Kierowcy.Module_Nowy_Plik_XML
Imports System.Data.OleDb
Imports JK_Bibliotekax_4
Imports ICDNBase
Imports ICDNPrac
Imports IOP_KALBLib
Imports IOP_KALB2Lib

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' CheckedChanged fires for the button being checked and for the one being unchecked. The block
    ''' under If runs only on check, and the lines after it run both times.
    ''' </summary>
    Private Sub RadioButton_Dodatki_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Dodatki.CheckedChanged

        If _Load Then Exit Sub

        If RadioButton_Dodatki.Checked Then

            JK_Rejestry.Rejestr_Zapisz("Typ importu", "Dodatki", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            ' The mapping button follows the save button, so both stay disabled after any change
            ' of selection.
            Button_Mapowania.Enabled = Button_Zapisz.Enabled

            ComboBox_Lista.Items.Clear()
            ' The blank first entry lets the user leave the list unselected.
            ComboBox_Lista.Items.Add("")
            ' Only active document definitions of class 600 are listed, and each one's DDf_Symbol
            ' becomes a combo item.
            Dim Tabela As System.Data.DataTable = Tabela_Select("DDf_Symbol", "CDN.DokDefinicje", " DDf_Nieaktywna = 0 and (DDf_Klasa = 600)  ", "", False, 0)

            For Each r As System.Data.DataRow In Tabela.Rows

                ComboBox_Lista.Items.Add(r("DDf_Symbol"))

            Next

        End If

        ' This runs on uncheck too, restoring the remembered "Lista Płac" value from the registry.
        ComboBox_Lista.Text = JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Lista Płac", "E").ToString()
        ' The combo stays usable only while Dodatki is checked. Because this line is outside the
        ' If, switching away from Dodatki disables the combo.
        ComboBox_Lista.Enabled = RadioButton_Dodatki.Checked

    End Sub

    Private Sub RB_Atrybuty_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Atrybuty.CheckedChanged

        If _Load Then Exit Sub

        If RB_Atrybuty.Checked Then

            JK_Rejestry.Rejestr_Zapisz("Typ importu", "Atrybuty", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

        ' This repeats the combo rule for the case where this button's change arrives after
        ' Dodatki's.
        ComboBox_Lista.Enabled = RadioButton_Dodatki.Checked


    End Sub

    Private Sub RadioButton_Stawki_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Stawki.CheckedChanged

        If _Load Then Exit Sub

        If RadioButton_Stawki.Checked Then

            JK_Rejestry.Rejestr_Zapisz("Typ importu", "Stawki", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

    End Sub

    Private Sub RadioButton_Zestawienia_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Zestawienia.CheckedChanged

        If _Load Then Exit Sub

        If RadioButton_Zestawienia.Checked Then

            JK_Rejestry.Rejestr_Zapisz("Typ importu", "Zestawienia", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

    End Sub

    Private Sub RB_Diety_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Diety.CheckedChanged
        If _Load Then Exit Sub

        If RB_Diety.Checked Then

            JK_Rejestry.Rejestr_Zapisz("Typ importu", "Diety", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

        ComboBox_Lista.Enabled = RadioButton_Dodatki.Checked

    End Sub

    Private Sub RB_4Trans_CheckedChanged(sender As Object, e As EventArgs) Handles RB_4Trans.CheckedChanged
        If _Load Then Exit Sub

        If RB_4Trans.Checked Then
            RadioButton_Czas.Enabled = True
            RadioButton_Nieobecnosci.Enabled = True
            RB_Diety.Enabled = True
            RB_Atrybuty.Enabled = True

            ' The source is stored under "Źródło danych" as a short code: "4T" here, "ST" and
            ' "TSR" in the handlers below.
            JK_Rejestry.Rejestr_Zapisz("Źródło danych", "4T", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

    End Sub

    Private Sub RB_SuperTacho_CheckedChanged(sender As Object, e As EventArgs) Handles RB_SuperTacho.CheckedChanged
        If _Load Then Exit Sub

        If RB_SuperTacho.Checked Then

            RadioButton_Czas.Enabled = True
            RadioButton_Nieobecnosci.Enabled = True
            RB_Diety.Enabled = True
            RB_Atrybuty.Enabled = True
            JK_Rejestry.Rejestr_Zapisz("Źródło danych", "ST", False)

            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

    End Sub

    Private Sub RadioButton_TSR_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TSR.CheckedChanged

        If _Load Then Exit Sub

        If RB_TSR.Checked Then

            ' Setting this raises Dodatki's own CheckedChanged if it was not already checked. That
            ' saves "Dodatki" and refills the combo before this handler continues.
            RadioButton_Dodatki.Checked = True
            ' TSR offers no Czas or Nieobecnosci import, so those buttons are disabled until
            ' 4Trans or SuperTacho is chosen.
            RadioButton_Czas.Enabled = False
            RadioButton_Nieobecnosci.Enabled = False
            RB_Diety.Enabled = True
            RB_Atrybuty.Enabled = True
            JK_Rejestry.Rejestr_Zapisz("Źródło danych", "TSR", False)
            Wyczysc_Dane()
            TextBox1.Text = ""

            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If

    End Sub

    Private Sub Wyczysc_Dane()
        ' Detaching the data source empties the grid, so rows loaded for the previous type or
        ' source are no longer shown.
        DGV_Dane.DataSource = Nothing
    End Sub

End Class
