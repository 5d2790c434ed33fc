' Imports pay additions from the SuperTacho CSV file chosen in OpenFileDialog1 and adds one record
' per value to pDodatkiPlacowe. Each record holds an employee, a pay period, a component acronym
' and name, and an amount. The header line selects one of three layouts. The first is driver
' blocks, with the period chosen in two date dialogs. The second is a fixed header with one row
' per item, and the period comes from that row's date. The third is older files whose header names
' the value columns, with one row per employee. Zero amounts are kept only when a registry setting
' says so, and parse errors are written to Label_Ostatnio.
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Only the header line is read before branching, and each branch then continues on the same
    ''' reader. The reader is closed at the end.
    ''' </summary>
    Public Sub import_SuperTacho_dodatki()
        Dim d As Integer, plik_CSV As String
        Dim Enc As System.Text.Encoding
        Dim pDodatkiPlacowe_w As JK_Bibliotekax_4.JK_Struktury.DodatkiPlacowe_Class.DodatekPlacowy
        ' Every layout is decoded as Windows-1250. The Polish markers searched for below only
        ' match under the right encoding.
        Enc = System.Text.Encoding.GetEncoding("Windows-1250")
        pDodatkiPlacowe = Nothing
        Dim objRead As New IO.StreamReader(OpenFileDialog1.FileName, Enc)
        plik_CSV = objRead.ReadLine()
        ' An empty file has no header: nothing to read.
        If IsNothing(plik_CSV) Then objRead.Close() : Exit Sub
        pDodatkiPlacowe_w = Nothing
        Dim PracNazwisko As String = ""
        Dim WyplacajDataOd As Date, WyplacajDataDo As Date
        ' Counts the value columns after the name and period columns. For example, the header
        ' "Nazwisko;Okres;A;B" splits into 4 parts, which gives 2.
        Dim iLiczbaElementow As Integer = plik_CSV.Split(";").Length - 2
        Dim NaglowekKomorki() As String = New String() {}
        ' ReDim to iLiczbaElementow + 2 gives iLiczbaElementow + 3 slots, which is one more than
        ' the split header needs, so CopyTo fits.
        ReDim NaglowekKomorki(iLiczbaElementow + 2)
        plik_CSV.Split(";").CopyTo(NaglowekKomorki, 0)
        ' The setting text is trimmed and upper-cased, so "tak", "Tak " and "TAK" all enable
        ' importing zero-valued components.
        Dim bImportujZeroweSkladniki As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Importuj zerowe składniki płacowe (ST) <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
        Dim KumulacjaWart As Double = 0
        ' A header containing both "Kierowca;" and ";Firma;" selects the driver-block layout.
        If (InStr(plik_CSV, "Kierowca;", vbBinaryCompare) > 0 And InStr(plik_CSV, ";Firma;", vbBinaryCompare) > 0) Then
            'Nowy wzór SuperTacho - z jednego pliku CSV mogą pochodzić pracownicy z wielu firm
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            Dim Okno_Data_Od As New JK_Bibliotekax_4.JK_Form_Wprowadz_Data
            Okno_Data_Od.Label_Grupy.Text = "Wprowadź początek okresu"
            ' The start date defaults to the first day of the current month, for example
            ' 2016-06-01.
            Okno_Data_Od.DateTimePicker1.Value = Format(Now(), "yyyy-MM-01")
            ' If the dialog is cancelled, the start date still falls back to the first day of the
            ' current month.
            If (Okno_Data_Od.ShowDialog(Me) = DialogResult.OK) Then WyplacajDataOd = Okno_Data_Od.DateTimePicker1.Value Else WyplacajDataOd = Format(Now(), "yyyy-MM-01")
            Dim Okno_Data_Do As New JK_Bibliotekax_4.JK_Form_Wprowadz_Data
            Okno_Data_Do.Label_Grupy.Text = "Wprowadź koniec okresu"
            ' The proposed end date is the last day of the start month. For a start of 2016-02-10,
            ' DaysInMonth returns 29, giving 2016-02-29.
            Okno_Data_Do.DateTimePicker1.Value = Format(WyplacajDataOd, "yyyy-MM-" & Format(DateTime.DaysInMonth(Year(WyplacajDataOd), Month(WyplacajDataOd)), "00"))
            If (Okno_Data_Do.ShowDialog(Me) = DialogResult.OK) Then WyplacajDataDo = Okno_Data_Do.DateTimePicker1.Value Else WyplacajDataDo = Format(WyplacajDataOd, "yyyy-MM-" & Format(DateTime.DaysInMonth(Year(WyplacajDataOd), Month(WyplacajDataOd)), "00"))
            If Not IsNothing(plik_CSV) Then
                objRead.Close()
                objRead = New IO.StreamReader(OpenFileDialog1.FileName, Enc)
                ' The file is reopened and read whole because ReadLine already consumed the
                ' header, and the block split needs the full text.
                plik_CSV = objRead.ReadToEnd()
                If Not IsNothing(plik_CSV) Then
                    Try
                        ' Splitting on "Kierowca;" makes each block begin with the driver's name.
                        ' The Try encloses the whole driver loop, so the first exception stops
                        ' this layout and shows the message together with the entire file text.
                        Dim Bloki_Kierowcow() As String = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(plik_CSV, "Kierowca;", StringSplitOptions.RemoveEmptyEntries)
                        Dim Wiersze_Bloku() As String
                        Dim Str_PracownikDaneOgolne As String
                        Dim Komorki_Wiersza() As String
                        For d = 0 To Bloki_Kierowcow.Length - 1
                            Wiersze_Bloku = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(Bloki_Kierowcow(d), vbCrLf, StringSplitOptions.RemoveEmptyEntries)
                            ' The driver's name is the first cell of the block's first line.
                            PracNazwisko = (Wiersze_Bloku(0).Trim.Split(";"))(0)
                            ' Only the text after "Do wypłacenia za cały okres" is kept.
                            Str_PracownikDaneOgolne = Mid(Bloki_Kierowcow(d), InStr(Bloki_Kierowcow(d), "Do wypłacenia za cały okres", vbBinaryCompare) + Len("Do wypłacenia za cały okres")).Trim
                            ' The text is then cut at the last "Razem do wypłacenia;", which
                            ' leaves just the component rows of this driver.
                            Str_PracownikDaneOgolne = Mid(Str_PracownikDaneOgolne, 1, InStrRev(Str_PracownikDaneOgolne, "Razem do wypłacenia;", -1, vbBinaryCompare) - 1).Trim
                            Wiersze_Bloku = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(Str_PracownikDaneOgolne, vbCrLf, StringSplitOptions.RemoveEmptyEntries)
                            For E = 0 To Wiersze_Bloku.Length - 1
                                Komorki_Wiersza = Wiersze_Bloku(E).Split(";")
                                ' The amount is the second cell. Dots become commas, so "12.50"
                                ' reads as 12,5 under a culture whose decimal separator is a
                                ' comma.
                                KumulacjaWart = CDbl(Komorki_Wiersza(1).Trim.Replace(".", ","))
                                ' Non-zero amounts are always kept, and zero amounts only when the
                                ' setting is on.
                                If (bImportujZeroweSkladniki And KumulacjaWart = 0) Or KumulacjaWart <> 0 Then
                                    pDodatkiPlacowe_w = Nothing
                                    pDodatkiPlacowe_w.Prac_Nazwisko = PracNazwisko
                                    pDodatkiPlacowe_w.Wyplacaj_DataOd = WyplacajDataOd
                                    pDodatkiPlacowe_w.Wyplacaj_DataDo = WyplacajDataDo
                                    ' In this layout, the acronym and the name are both the row's
                                    ' first cell.
                                    pDodatkiPlacowe_w.Dodatek_Akronim = Komorki_Wiersza(0).Trim
                                    pDodatkiPlacowe_w.Dodatek_Nazwa = Komorki_Wiersza(0).Trim
                                    pDodatkiPlacowe_w.Wartosc_1 = KumulacjaWart
                                    pDodatkiPlacowe.DodatkiPlacowe_AddNew(pDodatkiPlacowe_w)
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ' The error message and the raw file text replace the label's previous
                        ' content.
                        Label_Ostatnio.Text = "Błąd! => " & ex.Message & vbNewLine & plik_CSV
                    End Try
                End If
            End If
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        ElseIf plik_CSV = "Identyfikator zewnętrzny;Kierowca;Nr delegacji;Kraj docelowy;Data;Nazwa;Kwota;Waluta;Kurs waluty;Data kursu waluty;Tabela;Kwota w PLN" Then
            'Nowe warianty - tak jak w dokumentacji technicznej (wg. danych od Klienta) -> Nagłówek pliku: "Identyfikator zewnętrzny;Kierowca;Nr delegacji;Kraj docelowy;Data;Nazwa;Kwota;Waluta;Kurs waluty;Data kursu waluty;Tabela;Kwota w PLN"
            'w tym przypadku - pracownicy mogą być z róznych firm
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            ' Rows are read until ReadLine returns Nothing. The header was already consumed, and
            ' each row has its own Try, so a bad row is reported and skipped.
            While Not IsNothing(plik_CSV)
                plik_CSV = objRead.ReadLine()
                If Not IsNothing(plik_CSV) Then
                    Try
                        Dim Komorki_Wiersza() As String = plik_CSV.Split(";")
                        PracNazwisko = Komorki_Wiersza(1).Trim
                        ' The date in column 4 is split on "-". If the first part has two
                        ' characters, as in "06-2016", the parts are swapped to build
                        ' "2016-06-01". Otherwise, as in "2016-06-15", the first two parts become
                        ' "2016-06-01". The day is always dropped.
                        If Komorki_Wiersza(4).Trim.Split("-")(0).Length = 2 Then WyplacajDataOd = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(Komorki_Wiersza(4).Trim.Split("-")(1) & "-" & Komorki_Wiersza(4).Trim.Split("-")(0) & "-01", "").Value Else WyplacajDataOd = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(Komorki_Wiersza(4).Trim.Split("-")(0) & "-" & Komorki_Wiersza(4).Trim.Split("-")(1) & "-01", "").Value
                        ' The period ends on the last day of that month.
                        WyplacajDataDo = Format(WyplacajDataOd, "yyyy-MM-" & Format(DateTime.DaysInMonth(Year(WyplacajDataOd), Month(WyplacajDataOd)), "00"))
                        ' The amount is taken from column 11, the PLN amount.
                        KumulacjaWart = CDbl(Komorki_Wiersza(11).Trim)
                        If (bImportujZeroweSkladniki And KumulacjaWart = 0) Or KumulacjaWart <> 0 Then
                            pDodatkiPlacowe_w = Nothing
                            pDodatkiPlacowe_w.Prac_Nazwisko = PracNazwisko
                            pDodatkiPlacowe_w.Wyplacaj_DataOd = WyplacajDataOd
                            pDodatkiPlacowe_w.Wyplacaj_DataDo = WyplacajDataDo
                            ' The acronym is the name text up to its first space, so "DIET Dieta
                            ' krajowa" gives "DIET". A name with no space gives an empty acronym,
                            ' because InStr returns 0.
                            pDodatkiPlacowe_w.Dodatek_Akronim = Mid(Komorki_Wiersza(5), 1, InStr(Komorki_Wiersza(5), " ", vbBinaryCompare)).Trim
                            ' The full name text is kept untrimmed as the component name.
                            pDodatkiPlacowe_w.Dodatek_Nazwa = Komorki_Wiersza(5)
                            pDodatkiPlacowe_w.Wartosc_1 = KumulacjaWart
                            pDodatkiPlacowe.DodatkiPlacowe_AddNew(pDodatkiPlacowe_w)
                        End If
                    Catch ex As Exception
                        Label_Ostatnio.Text = "Błąd! => " & ex.Message & vbNewLine & plik_CSV
                    End Try
                End If
            End While
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        Else
            'Stare warianty
            While Not IsNothing(plik_CSV)
                plik_CSV = objRead.ReadLine()
                If Not IsNothing(plik_CSV) Then
                    Try
                        Dim Komorki As String() = plik_CSV.Split(";")
                        ' The first cell is the employee name, and the second is the period as
                        ' year.month or month.year.
                        PracNazwisko = Komorki(0).Trim
                        'Wzór1: '1 Suma;2016.06;1900,11;0,00;0,00;;
                        If Komorki(1).Trim.Split(".")(0).Length = 2 Then WyplacajDataOd = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(Komorki(1).Trim.Split(".")(1) & "-" & Komorki(1).Trim.Split(".")(0) & "-01", "").Value Else WyplacajDataOd = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(Komorki(1).Trim.Split(".")(0) & "-" & Komorki(1).Trim.Split(".")(1) & "-01", "").Value
                        ' As in the other layouts, the period runs from the first to the last day
                        ' of the parsed month.
                        WyplacajDataDo = Format(WyplacajDataOd, "yyyy-MM-" & Format(DateTime.DaysInMonth(Year(WyplacajDataOd), Month(WyplacajDataOd)), "00"))
                        ' Each value column d + 2 is paired with the header cell at the same
                        ' index, which names the component.
                        For d = 0 To iLiczbaElementow - 1
                            ' The values are parsed without replacing the decimal comma, as in
                            ' "1900,11" in the sample.
                            KumulacjaWart = CDbl(Komorki(d + 2).Trim)
                            If (bImportujZeroweSkladniki And KumulacjaWart = 0) Or KumulacjaWart <> 0 Then
                                pDodatkiPlacowe_w = Nothing
                                pDodatkiPlacowe_w.Prac_Nazwisko = PracNazwisko
                                pDodatkiPlacowe_w.Wyplacaj_DataOd = WyplacajDataOd
                                pDodatkiPlacowe_w.Wyplacaj_DataDo = WyplacajDataDo
                                ' The header text becomes both the acronym and the name,
                                ' untrimmed.
                                pDodatkiPlacowe_w.Dodatek_Akronim = NaglowekKomorki(d + 2)
                                pDodatkiPlacowe_w.Dodatek_Nazwa = NaglowekKomorki(d + 2)
                                pDodatkiPlacowe_w.Wartosc_1 = KumulacjaWart
                                pDodatkiPlacowe.DodatkiPlacowe_AddNew(pDodatkiPlacowe_w)
                            End If
                        Next
                    Catch ex As Exception
                        ' A failing row overwrites the label, so only the last error stays
                        ' visible.
                        Label_Ostatnio.Text = "Błąd! => " & ex.Message & vbNewLine & plik_CSV
                    End Try
                End If
            End While
        End If
        ' The reader is released on every path that gets past the empty-file check.
        objRead.Close()
    End Sub

End Class
