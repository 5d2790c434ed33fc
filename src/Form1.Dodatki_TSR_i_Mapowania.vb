' Imports pay supplements from an Excel sheet of driver data into a new supplement collection, and
' opens the mapping editor. The mapping editor pairs values from the loaded file with active
' entries in the database's CDN tables. import_TSR_dodatki reads the Dodatki sheet through the ACE
' OLE DB provider and sets the payment month for each row or once for the whole file. It then
' turns every extra non-empty column of each row into one supplement for that driver.
' Button_Mapowania_Click fills the editor's lower list from a CDN table and its upper list from
' distinct values of one DGV_Dane column, then shows it modally.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Parametry
Imports JK_Bibliotekax_4.Module_JK_Zapytania
Imports JK_Bibliotekax_4.Module_JK_Dzialania
Imports JK_Bibliotekax_4.Module_JK_Wstawianie
Imports JK_Bibliotekax_4.Module_JK_Opisy_XML
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Grid_EvrixDelegate
Imports JK_Bibliotekax_4.Grid_EvrixFon
Imports JK_Bibliotekax_4.Grid_Evrix
Imports JK_Bibliotekax_4.Grid_Evrix.Enumy
Imports JK_Bibliotekax_4.Module_JK_Funkcje_Statystyczne
Imports JK_Bibliotekax_4.Module_JK_Listy
Imports JK_Bibliotekax_4.JK_Folder_CSS
Imports JK_Bibliotekax_4.Module_JK_Excel
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Czas
Imports JK_Bibliotekax_4.Module_JK_TxBox
Imports JK_Bibliotekax_4.Module_JK_Rejestry

Partial Public Class Form1
    Inherits Form_Pusta

    ''' <summary>
    ''' Reads the sheet chosen in OpenFileDialog1 and fills pDodatkiPlacowe, one entry per driver
    ''' row and supplement column. Errors are shown as messages and never rethrown.
    ''' </summary>
    Public Sub import_TSR_dodatki()

        ' The collection is replaced first, so supplements from any earlier import are gone even
        ' if this import is later cancelled or fails.
        pDodatkiPlacowe = New JK_Struktury.DodatkiPlacowe_Class

        ' Only the text "TAK", after trimming and upper-casing, turns rounding on; any other
        ' value, including an empty one, leaves it off.
        Dim pZaokraglac As Boolean = Rejestr_Odczytaj("Zaokrąglaj wartości (atrybutów i dodatków) do dwóch miejsc po przecinku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"

        ' Read the same way; this decides whether a cell whose value is zero still becomes a
        ' supplement (see the test before DodatkiPlacowe_AddNew).
        Dim pImportuj_Zerowe As Boolean = Rejestr_Odczytaj("Importuj zerowe składniki płacowe (TSR)", False).ToString.Trim.ToUpper = "TAK"

        ' This value is only a placeholder; each imported cell gets a fresh instance further down.
        Dim pDodatek As New DodatkiPlacowe_Class.DodatekPlacowy
        Dim pTyp_Pliku As String = ""

        ' The type comes from the leading characters of the file name without its path. A name
        ' matching no prefix leaves the type empty, so the file follows the non-R-ZW paths: a
        ' month prompt, and the driver read from "Nazwa kierowcy".
        If Mid(OpenFileDialog1.SafeFileName, 1, Len("R-ZW")) = "R-ZW" Then
            pTyp_Pliku = "Plik R-ZW"
        ElseIf Mid(OpenFileDialog1.SafeFileName, 1, Len("R-ZRRZ")) = "R-ZRRZ" Then
            pTyp_Pliku = "Plik R-ZRRZ"
        ElseIf Mid(OpenFileDialog1.SafeFileName, 1, Len("R-RES")) = "R-RES" Then
            pTyp_Pliku = "Plik R-RES"
        Else
        End If

        Try

            ' If the provider is missing, the file can't be opened or the Dodatki sheet is absent,
            ' the failure surfaces at Open or Fill and is reported by the outer catch as a
            ' structure error.
            Dim strConOLE As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties=" & ControlChars.Quote & "Excel 12.0;HDR=Yes;IMEX=1" & ControlChars.Quote & ";"
            'cHDR->  The first row of the file will be treated as a header row if it is set to Yes but will be treated as data if it is set to No..
            'cIMEX -> sets the Import Export Mode.
            '0 for Export, 1 for Import and 2 for Linked mode. By specifying the IMEX=1, I set the mode so that it treats the mixed data as TEXT. 

            Dim strSELECT_XLS As String = " * "

            ' Every branch builds the same query. Only the demo flag changes it, adding TOP 10 so
            ' at most ten data rows are read.
            If pTyp_Pliku = "Plik R-ZW" Then
                strSELECT_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & strSELECT_XLS & "    FROM [Dodatki$] "

            ElseIf pTyp_Pliku = "Plik R-ZRRZ" Then
                strSELECT_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & strSELECT_XLS & "    FROM [Dodatki$] "

            ElseIf pTyp_Pliku = "Plik R-RES" Then
                strSELECT_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & strSELECT_XLS & "    FROM [Dodatki$] "
            Else
                strSELECT_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & strSELECT_XLS & "    FROM [Dodatki$] "
            End If
            Dim tabela As New DataTable
            Dim polaczenieOLE As New OleDb.OleDbConnection(strConOLE)
            polaczenieOLE.Open()
            Dim polecenieOLE As New OleDb.OleDbCommand(strSELECT_XLS, polaczenieOLE)
            Dim adapterOLE As New OleDb.OleDbDataAdapter(polecenieOLE)
            ' The Finally closes and disposes the connection even when Fill throws; the exception
            ' still reaches the outer catch.
            Try
                adapterOLE.Fill(tabela)
            Finally
                adapterOLE.Dispose()
                polecenieOLE.Dispose()
                polaczenieOLE.Close()
                polaczenieOLE.Dispose()
            End Try


#Region "Przegrucowanie pliku XLS"

            Try
                ' These are set from the month dialog. Cancelling it stops the import with nothing
                ' read.
                Dim pDataOd As DateTime = Now
                Dim pDataDo As DateTime = Now

                Dim pWierszXLS As DataRow
                Dim pColumn As DataColumn

                ' R-ZW rows carry their own month in the Miesiąc column. Every other type asks
                ' once for a year and month that applies to all rows.
                If pTyp_Pliku <> "Plik R-ZW" Then
                    Dim JK_Form_Wprowadz As New JK_Form_Wprowadz
                    With JK_Form_Wprowadz
                        .Text = "Podaj datę dla dodatków"
                        .Label.Text = "Wprowadź rok i miesiąć (rrrr-mm)"
                        ' The prompt defaults to the current year and month as four digits, a dash
                        ' and two digits.
                        .TextBox.Text = Format(Year(Now), "0000") & "-" & Format(Month(Now), "00")
                        If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            ' The text is split on dashes and only its first two parts are used.
                            ' Text without a dash throws here and is reported by the inner catch.
                            ' The built string is converted to DateTime implicitly, so its parsing
                            ' follows the current culture.
                            pDataOd = .TextBox.Text.Split("-")(0) & "-" & .TextBox.Text.Split("-")(1) & "-01"
                            ' The last day comes from the first day plus one month minus one day.
                            ' For April, the first of May minus one day is the 30th, so the range
                            ' ends on day 30.
                            pDataDo = .TextBox.Text.Split("-")(0) & "-" & .TextBox.Text.Split("-")(1) & "-" & Format(pDataOd.AddMonths(1).AddDays(-1).Day, "00")
                        Else
                            ' Cancelling returns with pDodatkiPlacowe left empty and no message
                            ' shown.
                            Exit Sub
                        End If
                    End With
                End If

                For Each pWierszXLS In tabela.Rows

                    If pTyp_Pliku = "Plik R-ZW" Then
                        ' Only the year and month of the parsed Miesiąc cell are kept, so the
                        ' period always spans the whole month, whatever day the cell holds.
                        Dim pData_OD As Date = Module_JK_Funkcje.JK_Data_Parse(pWierszXLS.Item("Miesiąc") & "", "")
                        pDataOd = Format(Year(pData_OD), "0000") & "-" & Format(Month(pData_OD), "00") & "-01"
                        ' The day count uses pDataOd, which was just set for this row, so it
                        ' matches this row's month.
                        pDataDo = Format(Year(pData_OD), "0000") & "-" & Format(Month(pData_OD), "00") & "-" & Format(pDataOd.AddMonths(1).AddDays(-1).Day, "00")

                    ElseIf pTyp_Pliku = "Plik R-ZRRZ" Then

                    End If

                    For Each pColumn In tabela.Columns

                        ' Identifying columns are skipped, compared without regard to case. The
                        ' list is the same for every file type, so any other extra column is
                        ' imported as a supplement. An empty cell adds no supplement.
                        If pColumn.ColumnName.ToUpper <> "Kierowca".ToUpper And pColumn.ColumnName.ToUpper <> "Nazwa kierowcy".ToUpper And pColumn.ColumnName.ToUpper <> "Miesiąc".ToUpper And pColumn.ColumnName.ToUpper <> "Typ umowy".ToUpper And pColumn.ColumnName.ToUpper <> "Typ".ToUpper And pColumn.ColumnName.ToUpper <> "Nazwa".ToUpper And pColumn.ColumnName.ToUpper <> "Ilość".ToUpper And pColumn.ColumnName.ToUpper <> "Stawka".ToUpper And pColumn.ColumnName.ToUpper <> "Waluta".ToUpper And pColumn.ColumnName.ToUpper <> "Kurs".ToUpper And pColumn.ColumnName.ToUpper <> "Data kursu".ToUpper AndAlso Not IsDBNull(pWierszXLS.Item(pColumn.ColumnName)) Then

                            ' Each imported cell gets its own instance before its fields are
                            ' filled and it is added.
                            pDodatek = New DodatkiPlacowe_Class.DodatekPlacowy

                            ' R-RES sheets name the driver in "Kierowca"; all other types use
                            ' "Nazwa kierowcy". If the expected column is missing, the inner catch
                            ' stops the import, and supplements added so far stay in the
                            ' collection.
                            If pTyp_Pliku = "Plik R-RES" Then
                                pDodatek.Prac_Nazwisko = pWierszXLS.Item("Kierowca") & ""
                            Else
                                pDodatek.Prac_Nazwisko = pWierszXLS.Item("Nazwa kierowcy") & ""
                            End If

                            pDodatek.Prac_Imie = ""
                            pDodatek.Wyplacaj_DataOd = pDataOd
                            pDodatek.Wyplacaj_DataDo = pDataDo
                            pDodatek.Wyplacaj_Na_Liscie = ""

                            ' With IMEX=1, a cell can arrive either as a Double or as text.
                            ' Rounding uses AwayFromZero, so 1.125 becomes 1.13 rather than the
                            ' 1.12 that banker's rounding would give.
                            If TypeOf pWierszXLS.Item(pColumn.ColumnName) Is Double Then
                                pDodatek.Wartosc_1 = IIf(pZaokraglac, Math.Round(pWierszXLS.Item(pColumn.ColumnName), 2, MidpointRounding.AwayFromZero), pWierszXLS.Item(pColumn.ColumnName))
                            Else
                                ' Text values are converted by CDbl with the current culture, so
                                ' dots are first turned into commas. Non-numeric text throws, which
                                ' stops the whole import.
                                pDodatek.Wartosc_1 = IIf(pZaokraglac, Math.Round(CDbl(pWierszXLS.Item(pColumn.ColumnName).Replace(".", ",")), 2, MidpointRounding.AwayFromZero), CDbl(pWierszXLS.Item(pColumn.ColumnName).Replace(".", ",")))
                            End If
                            ' The column header is the only identification the supplement carries;
                            ' the same text is stored as both acronym and name.
                            pDodatek.Dodatek_Akronim = pColumn.ColumnName
                            pDodatek.Dodatek_Nazwa = pColumn.ColumnName

                            ' With zero import on, every value is added. With it off, a value of 0
                            ' fails both halves of the test and is skipped.
                            If (pImportuj_Zerowe And pDodatek.Wartosc_1 = 0) Or pDodatek.Wartosc_1 <> 0 Then
                                pDodatkiPlacowe.DodatkiPlacowe_AddNew(pDodatek)
                            End If

                        End If

                    Next

                Next

            Catch ex As Exception
                ' A failure on any row stops the remaining rows. Entries already added to
                ' pDodatkiPlacowe are kept.
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XLS", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Exit Sub
            End Try


#End Region


        Catch ex As Exception
            ' This reports failures that happen before the rows are processed, such as opening the
            ' file or running the query.
            Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XLS", "Błąd struktury XLS " & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the mapping form for the currently selected data kind, shows it, then reminds the
    ''' user to load the file again.
    ''' </summary>
    Private Sub Button_Mapowania_Click(sender As Object, e As EventArgs) Handles Button_Mapowania.Click

        Dim JK_Form_Mapowanie_slim As New JK_Form_Mapowanie_slim

        ' The database acronym is the text before the first semicolon in the company selector. If
        ' there is no semicolon, the whole text is used.
        JK_Form_Mapowanie_slim.Mapowania_Akronim_Bazy = TSCB_Wielofirmowosc.Text.Split(";")(0)

        ' If none of the three format buttons is checked, Mapowania_Format is left unset.
        If RB_4Trans.Checked Then
            JK_Form_Mapowanie_slim.Mapowania_Format = "4Trans"
        ElseIf RB_TSR.Checked Then
            JK_Form_Mapowanie_slim.Mapowania_Format = "TSR"
        ElseIf RB_SuperTacho.Checked Then
            JK_Form_Mapowanie_slim.Mapowania_Format = "SuperTacho"
        End If

        Dim pOPT As String = ""
        ' All four branches follow the same pattern: set the headers and symbol, pick a database
        ' column from the registry, fill the lower list from that column, then fill the upper list
        ' from the file grid.
        If RadioButton_Czas.Checked Then
            JK_Form_Mapowanie_slim.DGV_Kolumny.Columns("DGV_Lewe_Gora_Wartosc").HeaderText = "Strefy z pliku"
            JK_Form_Mapowanie_slim.DGV_Lewe_Dol.Columns("DGV_Lewe_Dol_Wartosc").HeaderText = "Strefy z Optimy"
            JK_Form_Mapowanie_slim.Mapowania_Symbol = "KiP_StrefyPracy"
            ' The acronym column is used only when the registry value is "Akronim", compared
            ' without regard to case after trimming; any other value selects the name column.
            pOPT = IIf(Rejestr_Odczytaj("Odszukuj strefy w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "DST_Akronim", "DST_Nazwa")
            ' Only zone definitions with DST_Nieaktywny = 0 are offered.
            Dim pTabela_OPT As DataTable = Tabela_Select(" DST_Akronim, DST_Nazwa ", "CDN.DefinicjeStref", " DST_Nieaktywny = 0 ", pOPT, False, 0)
            For Each pWierszOPT As DataRow In pTabela_OPT.Rows
                JK_Form_Mapowanie_slim.Wartosci_Dol.Add(pWierszOPT(pOPT))
            Next
            For Each pWierszPLIK As DataGridViewRow In DGV_Dane.Rows
                ' Only zone values have single quotes doubled, so a zone from the file containing
                ' an apostrophe enters the upper list with two quotes.
                Dim pWartosc As String = pWierszPLIK.Cells("strefa").Value.ToString.Replace("'", "''").Trim
                ' When the value contains a bracket, only the text between the first "[" and the
                ' next "]" is kept, so "Praca [S1]" becomes "S1". If there is no closing "]",
                ' everything after "[" is kept.
                If InStr(pWartosc, "[") > 0 Then
                    pWartosc = Mid(pWartosc, InStr(pWartosc, "[") + 1).Trim
                    If InStr(pWartosc, "]") > 0 Then
                        pWartosc = Mid(pWartosc, 1, InStr(pWartosc, "]") - 1).Trim
                    End If
                End If
                ' Values already in the upper list are not added again, so each file value appears
                ' once.
                If Not JK_Form_Mapowanie_slim.Wartosci_Gora.Contains(pWartosc) Then
                    JK_Form_Mapowanie_slim.Wartosci_Gora.Add(pWartosc)
                End If
            Next
        ElseIf RadioButton_Nieobecnosci.Checked Then
            JK_Form_Mapowanie_slim.DGV_Kolumny.Columns("DGV_Lewe_Gora_Wartosc").HeaderText = "Nieobecności z pliku"
            JK_Form_Mapowanie_slim.DGV_Lewe_Dol.Columns("DGV_Lewe_Dol_Wartosc").HeaderText = "Nieobecności z Optimy"
            JK_Form_Mapowanie_slim.Mapowania_Symbol = "KiP_Nieobecnosci"
            pOPT = IIf(Rejestr_Odczytaj("Odszukuj nieobecności w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "TNB_Akronim", "TNB_Nazwa")
            ' Only absence types with TNB_Nieaktywny = 0 are offered.
            Dim pTabela_OPT As DataTable = Tabela_Select(" TNB_Akronim, TNB_Nazwa ", "CDN.TypNieobec", " TNB_Nieaktywny = 0 ", pOPT, False, 0)
            For Each pWierszOPT As DataRow In pTabela_OPT.Rows
                JK_Form_Mapowanie_slim.Wartosci_Dol.Add(pWierszOPT(pOPT))
            Next
            For Each pWierszPLIK As DataGridViewRow In DGV_Dane.Rows
                Dim pWartosc As String = pWierszPLIK.Cells("nieobecność").Value.ToString.Trim
                If InStr(pWartosc, "[") > 0 Then
                    pWartosc = Mid(pWartosc, InStr(pWartosc, "[") + 1).Trim
                    If InStr(pWartosc, "]") > 0 Then
                        pWartosc = Mid(pWartosc, 1, InStr(pWartosc, "]") - 1).Trim
                    End If
                End If
                If Not JK_Form_Mapowanie_slim.Wartosci_Gora.Contains(pWartosc) Then
                    JK_Form_Mapowanie_slim.Wartosci_Gora.Add(pWartosc)
                End If
            Next
        ElseIf RB_Atrybuty.Checked Then
            JK_Form_Mapowanie_slim.DGV_Kolumny.Columns("DGV_Lewe_Gora_Wartosc").HeaderText = "Atrybuty z pliku"
            JK_Form_Mapowanie_slim.DGV_Lewe_Dol.Columns("DGV_Lewe_Dol_Wartosc").HeaderText = "Atrybuty z Optimy"
            JK_Form_Mapowanie_slim.Mapowania_Symbol = "KiP_AtrybutyPlacowe"

            ' Here the registry chooses between name and description. Only "Nazwa" selects
            ' ATK_Nazwa; anything else selects ATK_Opis.
            pOPT = IIf(Rejestr_Odczytaj("Odszukuj atrybuty w OPT po <Nazwa/Opis>", False).ToString.Trim.ToUpper = "Nazwa".ToUpper, "ATK_Nazwa", "ATK_Opis")
            ' No filter is applied. The CASE expressions fill an empty name with the description
            ' and an empty description with the name, so the chosen column is empty only when both
            ' are.
            Dim pTabela_OPT As DataTable = Tabela_Select("Atk_AtkId, " & " case when Atk_Nazwa='' then Atk_Opis else Atk_Nazwa end as Atk_Nazwa, " & " case when Atk_Opis='' then Atk_Nazwa else Atk_Opis end as Atk_Opis", "CDN.OAtrybutyKlasy", "", "", False, 0)
            For Each pWierszOPT As DataRow In pTabela_OPT.Rows
                JK_Form_Mapowanie_slim.Wartosci_Dol.Add(pWierszOPT(pOPT))
            Next
            For Each pWierszPLIK As DataGridViewRow In DGV_Dane.Rows
                Dim pWartosc As String = pWierszPLIK.Cells("atrybut").Value.ToString.Trim
                If InStr(pWartosc, "[") > 0 Then
                    pWartosc = Mid(pWartosc, InStr(pWartosc, "[") + 1).Trim
                    If InStr(pWartosc, "]") > 0 Then
                        pWartosc = Mid(pWartosc, 1, InStr(pWartosc, "]") - 1).Trim
                    End If
                End If
                If Not JK_Form_Mapowanie_slim.Wartosci_Gora.Contains(pWartosc) Then
                    JK_Form_Mapowanie_slim.Wartosci_Gora.Add(pWartosc)
                End If
            Next

        ElseIf RadioButton_Dodatki.Checked Then
            JK_Form_Mapowanie_slim.DGV_Kolumny.Columns("DGV_Lewe_Gora_Wartosc").HeaderText = "Dodatki z pliku"
            JK_Form_Mapowanie_slim.DGV_Lewe_Dol.Columns("DGV_Lewe_Dol_Wartosc").HeaderText = "Dodatki z Optimy"
            JK_Form_Mapowanie_slim.Mapowania_Symbol = "KiP_DodatkiPlacowe"
            ' Only "Skrót" selects the short-code column; any other registry value uses the name.
            pOPT = IIf(Rejestr_Odczytaj("Odszukuj dodatki w OPT po <Skrót/Nazwa>", False).ToString.Trim.ToUpper = "Skrót".ToUpper, "TWP_Skrot", "TWP_Nazwa")
            ' Only active payment types whose TWP_Umowa is 0 or 2 are offered.
            Dim pTabela_OPT As DataTable = Tabela_Select(" TWP_Skrot, " & "TWP_Nazwa ", "CDN.TypWyplata", " TWP_Nieaktywny = 0 and TWP_Umowa in (0,2) ", pOPT, False, 0)
            For Each pWierszOPT As DataRow In pTabela_OPT.Rows
                JK_Form_Mapowanie_slim.Wartosci_Dol.Add(pWierszOPT(pOPT))
            Next
            For Each pWierszPLIK As DataGridViewRow In DGV_Dane.Rows
                Dim pWartosc As String = pWierszPLIK.Cells("dodatek").Value.ToString.Trim
                If InStr(pWartosc, "[") > 0 Then

                    pWartosc = Mid(pWartosc, InStr(pWartosc, "[") + 1).Trim
                    If InStr(pWartosc, "]") > 0 Then
                        pWartosc = Mid(pWartosc, 1, InStr(pWartosc, "]") - 1).Trim
                    End If
                End If
                If Not JK_Form_Mapowanie_slim.Wartosci_Gora.Contains(pWartosc) Then
                    JK_Form_Mapowanie_slim.Wartosci_Gora.Add(pWartosc)
                End If
            Next
        End If

        ' The form is modal and its dialog result is not checked, so the code below runs whether
        ' the user saved or closed it.
        JK_Form_Mapowanie_slim.ShowDialog(Me)

        ' This handler does not re-map rows already in DGV_Dane, so the message is always shown:
        ' changed mappings take effect only after the file is loaded again.
        Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Informacja, JK_Funkcje_Graficzne._Ikona.Informacja, "", "||Po zmianie mapowań wczytaj ponownie plik!", "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)

    End Sub

End Class
