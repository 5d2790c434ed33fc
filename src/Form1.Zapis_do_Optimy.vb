Imports System.Data.SqlClient





Imports JK_Bibliotekax_4


Partial Public Class Form1
   Inherits JK_Bibliotekax_4.Form_Pusta

   ''' <summary>
   ''' Writes the loaded rows of dt into the payroll system, and the checked import-type radio
   ''' button picks one branch: time summaries, work zones, absences, rates, pay attributes, diets,
   ''' or, by default, payroll additions. Each branch walks dt row by row and reports each row's
   ''' outcome through the "status" column, the status panel, or both. Everything runs on the UI
   ''' thread, so periodic DoEvents calls keep the form repainting during long loops.
   ''' </summary>
   Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

      ' Called with True here and with False as the very last step, so the two calls bracket all
      ' the work, the demo branch included.
      JK_Bibliotekax_4.Module_JK_Funkcje.JK_Powiedz(True)

      ' The bar is shown and DoEvents paints it before any slow database or COM work starts; it is
      ' hidden again at the end whatever branch ran.
      TS_ProgressBar.Visible = True

      System.Windows.Forms.Application.DoEvents()
      '-----------------------
      Dim _Licznik As Integer = 0
      ' A demo licence skips every write and only shows the information message at the end.
      If Not JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo Then

         ' The column is added only once; rebinding DataSource makes the grid show it. If it
         ' already exists, statuses left by an earlier run stay until a row overwrites them.
         If dt.Columns("status") Is Nothing Then
            Dim dc As New System.Data.DataColumn("status")
            dt.Columns.Add(dc)
            DGV_Dane.DataSource = dt.DefaultView
         End If

         Dim _Zaokr As Boolean = False

         ' The setting is trimmed and uppercased, so "tak" or " Tak " also turn rounding on. The
         ' flag is read only by the grouped pay-attribute import.
         If JK_Rejestry.Rejestr_Odczytaj("Zaokrąglaj wartości (atrybutów i dodatków) do dwóch miejsc po przecinku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then _Zaokr = True

         ' An exception that escapes a branch lands in the catch at the end, which stops the
         ' remaining rows of that branch; the grid reset after the Try still runs.
         Try
            ' Time summaries: after logging in through the COM application object, each row finds
            ' its employee and gets one new time summary saved in its own session.
            If RadioButton_Zestawienia.Checked = True Then
               Dim _JK_OPT_Login As Object
               ' Rows are processed only when the login call returns True; on False nothing is
               ' written, but the end-of-import entry below is still added.
               If JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;PK", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_Module_Optima.JK_OPT_Login, False, _JK_OPT_Login, False) = True Then

                  For Each row As DataRow In dt.Rows
                     _Licznik = _Licznik + 1
                     ' The counter triggers DoEvents on every eleventh row: it is reset to 0 when
                     ' it passes 10, so rows 11, 22, 33 and so on yield to the message loop. The
                     ' same pattern recurs in the other branches.
                     If _Licznik > 10 Then
                        System.Windows.Forms.Application.DoEvents()
                        _Licznik = 0
                     End If
                     Try
                        ' A fresh session for each row means the Save below commits only this
                        ' row's summary, and a failure leaves nothing pending for the next row.
                        JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession
                        Dim _CDNKadry_ListaPracownikow As CDNPrac.Pracownicy = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.Pracownicy")

                        Dim Prac As CDNPrac.Pracownik = New CDNPrac.Pracownik
                        Dim _Kontynuuj As Boolean = False

                        ' Four matching modes follow the radio buttons: surname then first name,
                        ' PESEL, first name then surname, and otherwise the employee code. The
                        ' cell is trimmed and its single quotes doubled to fit the SQL literal;
                        ' for example, with surname X and first name Y the cell must read "X Y" in
                        ' the first mode.
                        If RB_Nazwisko.Checked = True Then
                           Dim _Tabela As System.Data.DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Nazwisko) + ' ' + rtrim(PRI_Imie1) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'", "", False, 0)
                           If _Tabela.Rows.Count > 0 Then
                              ' The SQL lookup yields PRI_Kod from the first matching row, and
                              ' that code is then used as a filter to load the employee object
                              ' from the COM collection.
                              Prac = _CDNKadry_ListaPracownikow("PRA_Kod = '" & _Tabela.Rows(0)("Pracownik") & "'")
                              _Kontynuuj = True
                           End If

                        ElseIf RB_PESEL.Checked = True Then
                           Dim _Tabela As System.Data.DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Pesel) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'", "", False, 0)
                           If _Tabela.Rows.Count > 0 Then
                              Prac = _CDNKadry_ListaPracownikow("PRA_Kod = '" & _Tabela.Rows(0)("Pracownik") & "'")
                              _Kontynuuj = True
                           End If
                        ElseIf RB_Imie.Checked = True Then
                           Dim _Tabela As System.Data.DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Imie1) + ' ' + rtrim(PRI_Nazwisko) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'", "", False, 0)
                           If _Tabela.Rows.Count > 0 Then
                              Prac = _CDNKadry_ListaPracownikow("PRA_Kod = '" & _Tabela.Rows(0)("Pracownik") & "'")
                              _Kontynuuj = True
                           End If
                        Else
                           ' In code mode the COM filter uses the row's own value rather than the
                           ' PRI_Kod returned by the query; both come from the same trimmed cell.
                           Dim _Tabela As System.Data.DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRi_Kod) = '" & row("Pracownik").ToString.Trim.Replace("'", "''") & "' ", "", False, 0)
                           If _Tabela.Rows.Count > 0 Then
                              Prac = (_CDNKadry_ListaPracownikow(("PRA_Kod = '" & row("Pracownik").ToString.Trim.Replace("'", "''") & "'")))
                              _Kontynuuj = True
                           End If
                        End If

                        ' Without a match the row is marked as skipped, with the employee text in
                        ' both the status column and the panel.
                        If _Kontynuuj = True Then

                           ' The summary is created through the employee's working-time object;
                           ' its period comes from "data od" and "data do", converted by CDate
                           ' with the current culture.
                           Dim Czas As OP_KALBLib.CzasPracyClass = Prac.CzasPracy()
                           Dim Zestawienia_Czasu As OP_KALBLib.ZestawieniaCzasuPracy = Czas.Zestawienia()
                           Dim ObiektZestawienieCzasu As OP_KALBLib.ZestCzasuPracy = Zestawienia_Czasu.AddNew()
                           ObiektZestawienieCzasu.Okres.Od = CDate(row("data od"))
                           ObiektZestawienieCzasu.Okres.Do = CDate(row("data do"))

                           ObiektZestawienieCzasu.Ilosc = CInt(row("praca dni"))

                           ' Dots are replaced by commas before CDbl, so the conversion relies on
                           ' a culture whose decimal separator is a comma; under such a culture
                           ' "7.5" becomes "7,5" and parses as 7.5. The number is then passed to
                           ' Liczba_Godzin_na_HH_mm and its result assigned.
                           ObiektZestawienieCzasu.Czas = Liczba_Godzin_na_HH_mm(CDbl(row("praca godziny").ToString.Replace(".", ",")))
                           ObiektZestawienieCzasu.CzasNoc = Liczba_Godzin_na_HH_mm(CDbl(row("godziny nocne").ToString.Replace(".", ",")))

                           ObiektZestawienieCzasu.CzasSW = Liczba_Godzin_na_HH_mm(CDbl(row("praca w swieta").ToString.Replace(".", ",")))
                           ObiektZestawienieCzasu.CzasWolne = Liczba_Godzin_na_HH_mm(CDbl(row("praca w dni wolne").ToString.Replace(".", ",")))

                           ObiektZestawienieCzasu.Nadgodziny50 = Liczba_Godzin_na_HH_mm(CDbl(row("nadgodziny 50").ToString.Replace(".", ",")))
                           ObiektZestawienieCzasu.Nadgodziny100 = Liczba_Godzin_na_HH_mm(CDbl(row("nadgodziny 100").ToString.Replace(".", ",")))

                           ' The status is set only after Save returns, so a row whose Save throws
                           ' ends in the catch with "pominięto!" instead.
                           JK_Module_Optima.JK_OPT_Sesja.Save()
                           row("status") = "zaimportowano"
                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(row("Pracownik").ToString.Trim & " data od: " & Format(CDate(row("data od")), "yyyy-MM-dd") & " data do: " & Format(CDate(row("data do")), "yyyy-MM-dd") & " - zaimportowano.", False, "", False, False)
                        Else
                           row("status") = "brak pracownika " & row("Pracownik").ToString.Trim & " - pominięto!"
                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#Pbrak pracownika " & row("Pracownik").ToString.Trim & " data od: " & Format(CDate(row("data od")), "yyyy-MM-dd") & " data do: " & Format(CDate(row("data do")), "yyyy-MM-dd") & " - pominięto!", False, "", False, False)
                        End If
                        ' Runs after found and not-found rows alike, but not after a row that
                        ' threw.
                        JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                     Catch ex As Exception
                        ' Any failure in lookup, conversion or Save marks just this row, and the
                        ' loop goes on with the next one.
                        row("status") = "pominięto!" & vbNewLine & ex.Message
                        ' The handler writes the raw cell text of the dates instead of formatting
                        ' them through CDate, so a date that failed to convert cannot throw again
                        ' inside the catch.
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd! " & row("Pracownik").ToString.Trim & " data od: " & row("data od").ToString & " data do: " & row("data do").ToString & " - pominięto! " & vbNewLine & ex.Message, False, "", False, False)
                     End Try

                  Next

               End If

               ' Written whether or not the login succeeded.
               JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#ZKoniec importu.", False, "", False, False)
               '------------------------------------  Import strefy pracy ze zmiennej zawierającej listę nazw wartości i tabeli zawierającej dane do zaimportowania
            ElseIf RadioButton_Czas.Checked = True Then
               ' Zone mappings are selected by source format (4Trans when RB_4Trans is checked,
               ' otherwise SuperTacho), this assembly's name, the KiP_StrefyPracy symbol and the
               ' current database acronym.
               Dim _Filtr1 As String = " JK_Mapowania.JK_Mapowania_Format = '" & IIf(RB_4Trans.Checked = True, "4Trans", "SuperTacho") & "' and " & " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and " & " JK_Mapowania_Symbol = '" & "KiP_StrefyPracy" & "' and JK_Mapowania_Akronim_Bazy = '" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Baza_Akronim & "' "
               Dim Slownik_Strefy_Mapowania As New Dictionary(Of String, String)
               For Each row_Mapowania As System.Data.DataRow In JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _Filtr1, "", True, 0).Rows
                  ' Keys are the left values trimmed and uppercased. Add throws on a second
                  ' mapping with the same key, and that exception reaches the outer catch before
                  ' any row is written.
                  Slownik_Strefy_Mapowania.Add(row_Mapowania("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row_Mapowania("JK_Mapowania_WartoscPrawa"))
               Next

               'znajdz id strefy  DST_Nazwa
               Dim Tabela_Strefy As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("DST_DstId, DST_Akronim, DST_Nazwa", "CDN.DefinicjeStref", "", "", False, 0)

               ' For each row: find the employee, resolve the zone, find or create that employee's
               ' day record, then append one hour range to it.
               For Each row As DataRow In dt.Rows
                  _Licznik = _Licznik + 1
                  If _Licznik > 10 Then
                     System.Windows.Forms.Application.DoEvents()
                     _Licznik = 0
                  End If
                  ' The employee is looked up in CDN.PracEtaty with the same expression for the
                  ' filter and the sort; the display column falls back to the code in PESEL mode.
                  ' Unlike the summary branch, the cell is not trimmed here, and only PRE_PraId is
                  ' used afterwards.
                  Dim Tabela_Pracow As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRE_PraId as PRE_PraId, " & IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)")) & " AS pre_Nazwisko_imie", "CDN.PracEtaty", "" & IIf(RB_PESEL.Checked = True, "rtrim(PRE_Pesel)", IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)"))) & "='" & row("pracownik").ToString.Replace("'", "''") & "'", IIf(RB_PESEL.Checked = True, "rtrim(PRE_Pesel)", IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)"))) & "", False, 0)
                  If Tabela_Pracow.Rows.Count > 0 Then
                     Dim JK_CDN_PraId As Integer = Tabela_Pracow.Rows(0)(0)
                     ' The day is rebuilt as a midnight timestamp, so any time part in the "data"
                     ' cell does not affect which day record is found.
                     Dim PPR_Data As String = Format(CDate(row("data")), "yyyy-MM-dd") & " 00:00:00"
                     Dim parametry As String = ""
                     Dim Data_operacji As Date = Now()
                     ' The zone is uppercased to match the mapping keys. DataTable.Select compares
                     ' strings case-insensitively by default, so the uppercasing does not prevent
                     ' a direct match against the zone table.
                     Dim strefa As String = row("strefa").ToString.Replace("'", "''").ToUpper
                     Dim JK_DstId As Integer = -1

                     ' This setting is read again for every row; "Akronim" in any letter case
                     ' selects DST_Akronim, and any other value, empty included, selects
                     ' DST_Nazwa.
                     Dim Nazwa_Akronim As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj strefy w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "DST_Akronim", "DST_Nazwa")
                     Dim _Row_Stref() As DataRow = Tabela_Strefy.Select(Nazwa_Akronim & " = '" & strefa & "' ")

                     ' A direct match in the zone table wins. Only on a miss does the mapping
                     ' translate the name, and that translated name is then searched in the same
                     ' column; for example, a file zone X mapped to Y resolves to the zone named
                     ' Y.
                     If _Row_Stref.Length > 0 Then

                        JK_DstId = _Row_Stref(0)("DST_DstId")
                     Else
                        If Slownik_Strefy_Mapowania.ContainsKey(strefa) = True Then
                           _Row_Stref = Tabela_Strefy.Select(Nazwa_Akronim & " = '" & Slownik_Strefy_Mapowania(strefa) & "' ")
                           If _Row_Stref.Length > 0 Then
                              JK_DstId = _Row_Stref(0)("DST_DstId")
                           End If
                        End If
                     End If

                     ' JK_DstId stays -1 when neither the direct search nor the mapped search
                     ' found a zone, and then the row is skipped with "brak strefy pracy".
                     If JK_DstId > -1 Then

                        ' Only the HH:mm:ss part of "od" and "do" is kept and joined to one fixed
                        ' base day, so the day part of those cells is dropped.
                        Dim godz_od As String = "1899-12-30 " & Format(CDate(row("od")), "HH:mm:ss")
                        Dim godz_do As String = "1899-12-30 " & Format(CDate(row("do")), "HH:mm:ss")

                        ' Several zones on the same day share one day record: an existing record
                        ' for this employee and day is reused, otherwise Tabela_Insert creates it
                        ' and its returned PPR_PprId becomes the parent id.
                        Dim Tabela_Pracow_Praca_Dni As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("*", "CDN.PracPracaDni", "PPR_PraId=" & JK_CDN_PraId & " and PPR_Data='" & PPR_Data & "'", "", False, 0)

                        Dim _ID_PraDni As Integer = 0
                        If Tabela_Pracow_Praca_Dni.Rows.Count = 0 Then
                           _ID_PraDni = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Insert("CDN.PracPracaDni", "PPR_PraId, PPR_Data, PPR_OpeZalId, PPR_StaZalId, PPR_TS_Zal, PPR_OpeModId, PPR_StaModId, PPR_TS_Mod, PPR_Zrodlo", JK_CDN_PraId & ",'" & PPR_Data & "',1,1,'" & Data_operacji & "',1,1,'" & Data_operacji & "',0", "PPR_PprId", "PPR_PprId", False, 0)

                        Else
                           _ID_PraDni = Tabela_Pracow_Praca_Dni.Rows(0)("PPR_PprId")
                        End If

                        Dim _PGR_Lp As Integer = 1

                        ' The next position is the highest existing PGR_Lp plus one; isnull turns
                        ' the empty case into 0, so the first range of a day gets 1. For example,
                        ' ranges at positions 1 and 2 give 3.
                        Dim Tabela_Praca_DniGodz As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("isnull(MAX(PGR_Lp),0) AS LP", "CDN.PracPracaDniGodz", "PGR_PprId = " & _ID_PraDni, "", False, 0)
                        If Tabela_Praca_DniGodz.Rows.Count > 0 Then
                           _PGR_Lp = Tabela_Praca_DniGodz.Rows(0)("LP") + 1
                        End If

                        ' The values follow the order of the column list in the insert below:
                        ' parent day id, position, start, end, zone, then constant fields.
                        parametry = _ID_PraDni & "," & _PGR_Lp & ",'" & godz_od & "','" & godz_do & "'," & JK_DstId & ",1,1,'',1"
                        ' A non-zero return from the insert counts as success.
                        If JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Insert("CDN.PracPracaDniGodz", "PGR_PprId, PGR_Lp, PGR_OdGodziny, PGR_DoGodziny, PGR_Strefa, PGR_DzlId, PGR_PrjId, PGR_Uwagi, PGR_OdbNadg", parametry, "PGR_PgrId", "PGR_PgrId", False, 0) <> 0 Then
                           row("status") = "zaimportowano"
                        Else
                           row("status") = "niepowodzenie!"
                        End If
                     Else
                        row("status") = "pominięto!" & vbNewLine & "brak strefy pracy"
                     End If
                  Else
                     row("status") = "pominięto!" & vbNewLine & "brak pracownika"
                  End If
                  ' This loop also yields on every row, in addition to the counter above.
                  Application.DoEvents()

               Next
               JK_Bibliotekax_4.Module_JK_Funkcje.oo()
               '------------------------------------  Import nieobecności ze zmiennej zawierającej listę nazw wartości i tabeli zawierającej dane do zaimportowania
            ElseIf RadioButton_Nieobecnosci.Checked = True Then

               'pobierz mapowania
               Dim _Filtr1 As String = " JK_Mapowania.JK_Mapowania_Format = '" & IIf(RB_4Trans.Checked = True, "4Trans", "SuperTacho") & "' and " & " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and " & " JK_Mapowania_Symbol = '" & "KiP_Nieobecnosci" & "' and JK_Mapowania_Akronim_Bazy = '" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Baza_Akronim & "' "

               ' Absence mappings are loaded with the same filter shape, using the
               ' KiP_Nieobecnosci symbol; a duplicate key stops the branch through the outer
               ' catch.
               Dim Slownik_Nieobecnosci_Mapowania As New Dictionary(Of String, String)
               For Each row_Mapowania As System.Data.DataRow In JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _Filtr1, "", True, 0).Rows
                  Slownik_Nieobecnosci_Mapowania.Add(row_Mapowania("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row_Mapowania("JK_Mapowania_WartoscPrawa"))
               Next

               ' Read once before the loop; "Akronim" selects TNB_Akronim, and any other value
               ' selects TNB_Nazwa.
               Dim _Pobierz_Nazwy_Akronimy As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj nieobecności w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "TNB_Akronim", "TNB_Nazwa")

               For Each row As DataRow In dt.Rows
                  ' The status strip shows the current employee and the message loop runs for
                  ' every row.
                  TSL_Status.Text = row("pracownik")
                  System.Windows.Forms.Application.DoEvents()
                  ' Prefixing with "" turns a DBNull cell into an empty string before InStr. Rows
                  ' already carrying the "błąd odszukania nieobecności" text are passed over and
                  ' keep their status unchanged.
                  If InStr(("" & row("nieobecność")).ToString, "błąd odszukania nieobecności") = 0 Then
                     'pobierz pracownikow

                     Dim Tabela_Pracow As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRE_PraId as PRE_PraId, " & IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)")) & " AS pre_Nazwisko_imie", "CDN.PracEtaty", "" & IIf(RB_PESEL.Checked = True, "rtrim(PRE_Pesel)", IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)"))) & "='" & row("pracownik").ToString.Replace("'", "''") & "'", IIf(RB_PESEL.Checked = True, "rtrim(PRE_Pesel)", IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)"))) & "", False, 0)

                     If Tabela_Pracow.Rows.Count > 0 Then

                        ' Without a mapping entry, the file's absence name is used as it stands.
                        Dim Nieobecnosc_Nazwa As String = row("nieobecność")
                        If Slownik_Nieobecnosci_Mapowania.ContainsKey(Nieobecnosc_Nazwa.Trim.ToUpper) = True Then
                           Nieobecnosc_Nazwa = Slownik_Nieobecnosci_Mapowania(Nieobecnosc_Nazwa.Trim.ToUpper)
                        End If

                        ' Only active absence types are searched, against the right-trimmed chosen
                        ' column; sorting by TNB_Nazwa makes the first row the alphabetically
                        ' first when several match.
                        Dim Tabela_Nieobecnosc As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("TNB_TnbId, TNB_Akronim, TNB_Nazwa", "CDN.TypNieobec", "TNB_Nieaktywny=0 and rtrim(" & _Pobierz_Nazwy_Akronimy & ") = '" & Nieobecnosc_Nazwa.Replace("'", "''") & "'", "TNB_Nazwa", False, 0)
                        If Tabela_Nieobecnosc.Rows.Count > 0 Then
                           Dim _CDNKadry_ListaPracownikow_PracId As Integer = Tabela_Pracow.Rows(0)(0)
                           ' The current time is passed as the second procedure argument,
                           ' formatted by concatenation with the current culture.
                           Dim PPR_Data As Date = Now()
                           Dim Abs_TnbId As Integer = Tabela_Nieobecnosc.Rows(0)("TNB_TnbId")
                           ' Both bounds are cut to midnight of their day. The second pair is
                           ' identical to the first and fills the later pair of date arguments.
                           Dim Abs_DataOd As String = Format(CDate(row("od")), "yyyy-MM-dd") & " 00:00:00"
                           Dim Abs_DataDo As String = Format(CDate(row("do")), "yyyy-MM-dd") & " 00:00:00"
                           Dim Abs_DataOd2 As String = Format(CDate(row("od")), "yyyy-MM-dd") & " 00:00:00"
                           Dim Abs_DataDo2 As String = Format(CDate(row("do")), "yyyy-MM-dd") & " 00:00:00"
                           Dim Abs_Typ As Integer = 1
                           Dim Abs_Usp As Integer = 1
                           ' The procedure call is assembled as text with positional arguments, so
                           ' its order must match the parameter list of
                           ' CDN.PracModyfikujNieobecnosc.
                           Dim Komenda As String = "exec CDN.PracModyfikujNieobecnosc   " & _
                           _CDNKadry_ListaPracownikow_PracId & _
                           ",'" & PPR_Data & "',NULL," & _
                           Abs_TnbId & _
                           ",'" & Abs_DataOd & "','" & Abs_DataDo & "','Zapis powstał przy użyciu Import KiP',22,'" & Abs_DataOd2 & "','" & Abs_DataDo2 & "',''," & Abs_Typ & "," & _
                           Abs_Usp

                           ' The success and failure labels are handed to
                           ' Tabela_WykonajPolecenie_Message, and whatever it returns becomes the
                           ' row's status.
                           row("status") = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Message(Komenda, False, "zaimportowano", "niepowodzenie!", True)
                        Else
                           row("status") = "pominięto! brak nieobecności"
                        End If

                     Else
                        row("status") = "pominięto! brak pracownika " & "(" & row("pracownik") & ")"
                     End If
                  Else
                     JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                  End If

               Next
               JK_Bibliotekax_4.Module_JK_Funkcje.oo()
               ' Shown after all rows, whether or not any import succeeded.
               TSL_Status.Text = "Koniec importu"
               System.Windows.Forms.Application.DoEvents()
            ElseIf RadioButton_Stawki.Checked = True Then
               For Each row As DataRow In dt.Rows
                  _Licznik = _Licznik + 1
                  If _Licznik > 10 Then
                     System.Windows.Forms.Application.DoEvents()
                     _Licznik = 0
                  End If
                  ' In a name mode the "pracownik" column is matched; in PESEL or code mode the
                  ' "akronim" column is matched instead. TOP (1) with PRE_PreId DESC picks the row
                  ' with the highest PreId when the employee has several.
                  Dim _Pracownicy_CDNKadry As System.Data.DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("TOP (1) PRE_PreId", "CDN.PracEtaty", "" & IIf(RB_PESEL.Checked = True, "rtrim(PRE_Pesel)", IIf(RB_Imie.Checked = True, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", IIf(RB_Nazwisko.Checked = True, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)"))) & "='" & IIf(RB_Nazwisko.Checked = True Or RB_Imie.Checked = True, row("pracownik"), row("akronim")).ToString.Replace("'", "''") & "'", "PRE_PreId DESC", False, 0)
                  If _Pracownicy_CDNKadry.Rows.Count > 0 Then

                     Dim _Stawka As Decimal
                     ' The rate is taken from the fourth column by index. Commas become dots and
                     ' parsing uses the invariant culture, so "12,50" and "12.50" both give 12.5.
                     ' AndAlso skips the update when parsing fails, and success requires exactly
                     ' one affected row; otherwise the row gets the same text as a missing
                     ' employee.
                     If Decimal.TryParse(row(3).ToString.Replace(",", "."), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, _Stawka) AndAlso JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie("update TOP (1) cdn.pracetaty set PRE_ETAStawka = " & _Stawka.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where pre_preid = " & _Pracownicy_CDNKadry.Rows(0)("PRE_PreId"), False, 0) = 1 Then
                        row("status") = "zaimportowano"
                     Else
                        row("status") = "pominięto!" & vbNewLine & "brak pracownika"
                     End If
                  Else
                     row("status") = "pominięto!" & vbNewLine & "brak pracownika"
                  End If

               Next
            ElseIf RB_Atrybuty.Checked = True Then
               ' Pay attributes are imported in two passes: first the dt rows are gathered into
               ' one collection, then each collected attribute is written to the payroll system.
               ' Only the status panel is updated; dt rows get no status here.
               Dim _JK_OPT_Login As Object
               If JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;PK", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_Module_Optima.JK_OPT_Login, False, _JK_OPT_Login, False) = True Then

                  ' One session serves the first attribute; later ones get a fresh session after
                  ' each save or failure.
                  JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession

                  Dim _Grupowanie As Boolean = False

                  If JK_Rejestry.Rejestr_Odczytaj("Czy grupować atrybuty <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then _Grupowanie = True

                  Dim AtrybutyPlacoweNaPracownika As New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class

                  For Each row As DataRow In dt.Rows
                     ' Rows whose attribute text starts with "błąd odszukania" are left out of the
                     ' collection altogether.
                     If Mid(row("atrybut").ToString.Trim, 1, "błąd odszukania".Length) <> "błąd odszukania" Then

                        Dim Atrybut As New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy

                        ' Prac_Nazwisko holds whatever identifier the row carries (name, PESEL or
                        ' code), and the second pass matches it according to the checked mode.
                        Atrybut.Prac_Nazwisko = row("pracownik").ToString.Trim
                        Atrybut.Wyplacaj_DataOd = CDate(row("wyplacaj od"))
                        Atrybut.Wyplacaj_DataDo = CDate(row("wyplacaj do"))

                        Atrybut.Atrybut_Nazwa = row("atrybut").ToString.Trim
                        Atrybut.Wartosc = CDbl(row("wartość").ToString.Replace(".", ","))

                        ' With grouping on, AtrybutyPlacowe_Dopisz_Wartosc receives each attribute
                        ' together with the rounding flag; otherwise AtrybutyPlacowe_AddNew
                        ' receives it and the rounding flag plays no part.
                        If _Grupowanie = True Then
                           AtrybutyPlacoweNaPracownika.AtrybutyPlacowe_Dopisz_Wartosc(Atrybut, _Zaokr)
                        Else
                           AtrybutyPlacoweNaPracownika.AtrybutyPlacowe_AddNew(Atrybut)
                        End If
                     End If
                  Next

                  For Each Atrybut In AtrybutyPlacoweNaPracownika.AtrybutyPlacowe
                     _Licznik = _Licznik + 1
                     If _Licznik > 10 Then
                        System.Windows.Forms.Application.DoEvents()
                        _Licznik = 0
                     End If

                     Dim Tabela As System.Data.DataTable
                     If RB_Nazwisko.Checked = True Then
                        Tabela = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Nazwisko) + ' ' + rtrim(PRI_Imie1) = '" & Atrybut.Prac_Nazwisko.Trim.Replace("'", "''") & "'", "", False, 0)
                     ElseIf RB_PESEL.Checked = True Then
                        Tabela = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Pesel) = '" & Atrybut.Prac_Nazwisko.Trim.Replace("'", "''") & "'", "", False, 0)
                     ElseIf RB_Imie.Checked = True Then
                        Tabela = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRI_Imie1) + ' ' + rtrim(PRI_Nazwisko) = '" & Atrybut.Prac_Nazwisko.Trim.Replace("'", "''") & "'", "", False, 0)
                     Else
                        Tabela = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_Kod as Pracownik", "CDN.Pracidx", "rtrim(PRi_Kod) = '" & Atrybut.Prac_Nazwisko.Trim.Replace("'", "''") & "' ", "", False, 0)
                     End If

                     If Tabela.Rows.Count > 0 Then
                        Dim Ob_Atrb_Klas As New OP_KALB2Lib.KlasaAtrybutowClass

                        Try

                           ' Read for every attribute; "Nazwa" selects ATK_Nazwa, and any other
                           ' value selects ATK_Opis.
                           Dim _Pobierz_Nazwy_Akronimy As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj atrybuty w OPT po <Nazwa/Opis>", False).ToString.Trim.ToUpper = "Nazwa".ToUpper, "ATK_Nazwa", "ATK_Opis")

                           ' When no attribute class matches, the exception goes to the catch
                           ' below, which reports the attribute as missing and moves on.
                           Ob_Atrb_Klas = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDNKalend.KlasyAtrybutow").Item(_Pobierz_Nazwy_Akronimy & " = '" & Atrybut.Atrybut_Nazwa.Replace("'", "''") & "'")

                           Dim _CDNKadry_ListaPracownikow As CDNPrac.Pracownicy = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.Pracownicy")

                           Dim Prac As CDNPrac.Pracownik = _CDNKadry_ListaPracownikow("PRA_Kod = '" & Tabela.Rows(0)("Pracownik").ToString.Trim & "'")


                           Dim PracAtrybuty As New OP_KALB2Lib.AtrybutClass

                           ' An exception from the lookup is taken to mean the employee has no
                           ' such attribute yet, so a new one is added and bound to the class
                           ' found above; later imports reuse it and only add history.
                           Try
                              PracAtrybuty = Prac.Atrybuty("OAT_NazwaKlasy = '" & Atrybut.Atrybut_Nazwa.Replace("'", "''") & "'")

                           Catch ex As Exception
                              PracAtrybuty = Prac.Atrybuty.AddNew
                              PracAtrybuty.Klasa = Ob_Atrb_Klas

                           End Try

                           ' Each import adds one history entry covering the payout period. The
                           ' value is stored as text through CStr, which formats with the current
                           ' culture. AktualizujHistorie runs before Save.
                           Dim _Atrybuty As OP_KALB2Lib.AtrybutHistClass = PracAtrybuty.Historia.AddNew
                           _Atrybuty.Okres.Od = Atrybut.Wyplacaj_DataOd
                           _Atrybuty.Okres.Do = Atrybut.Wyplacaj_DataDo
                           _Atrybuty.Wartosc = CStr(Atrybut.Wartosc)
                           _Atrybuty.AktualizujHistorie()

                           JK_Module_Optima.JK_OPT_Sesja.Save()
                           JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Atrybut.Prac_Nazwisko.Trim & " wyplacaj od: " & Format(Atrybut.Wyplacaj_DataOd, "yyyy-MM-dd") & " wyplacaj do: " & Format(Atrybut.Wyplacaj_DataDo, "yyyy-MM-dd") & " - zaimportowano.", False, "", False, False)
                           ' Switching to a new session after each save keeps the next attribute's
                           ' changes apart from this one.
                           JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession
                        Catch ex As Exception
                           ' After a failure the new session means pending changes of the failed
                           ' attribute are not saved with the next one. The panel entry names the
                           ' attribute whatever the cause, while the log holds the actual message.
                           JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession
                           JK_Bibliotekax_4.Module_LOG.LOG_Zapisz_do_LOGu("Błąd! => (Zapis_Danych - RB_Atrybuty) szukany PRA_Kod = '" & Atrybut.Prac_Nazwisko.Trim & "' " & ex.Message, "", "Ścieżka do plików LOG")
                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#Pbrak atrybutu w Optimie  " & Atrybut.Atrybut_Nazwa & " - pominięto!", False, "", False, False)
                        End Try

                     Else
                        ' Unmatched employees are reported in the panel only.
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#Pbrak pracownika " & Atrybut.Prac_Nazwisko.Trim & " - pominięto!", False, "", False, False)
                     End If
                  Next

               Else
                  ' On a failed login the library's last error message is shown instead.
                  Label_Ostatnio.Text = JK_Bibliotekax_4.JK_Module1._Bledy_Ostatni_Komunikat
               End If
               JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#ZKoniec importu.", False, "", False, False)

            ElseIf RB_Diety.Checked = True Then
               Dim _JK_OPT_Login As Object
               If JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;PK", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_Module_Optima.JK_OPT_Login, False, _JK_OPT_Login, False) = True Then

                  JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession

                  Dim _Grupowanie As Boolean = False
                  Dim _Grupowanie_Kraj As Boolean = False
                  Dim _Grupowanie_JakoSuma As Boolean = False

                  ' Three settings choose the diet layout: one diet per month for the employee,
                  ' one per month and country, or separate entries. The third flag is set when the
                  ' setting reads "jako osobne zapisy", and it switches new monthly diets to
                  ' single-day periods.
                  If JK_Rejestry.Rejestr_Odczytaj("Czy sumować diety do jednej pozycji dla pracownika <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then _Grupowanie = True
                  If JK_Rejestry.Rejestr_Odczytaj("Czy sumować diety wg kraju dla pracownika <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then _Grupowanie_Kraj = True
                  If JK_Rejestry.Rejestr_Odczytaj("Czy import diet zapisywać jako cały miesiąc czy jako osobne zapisy", False).ToString.Trim.ToUpper = "jako osobne zapisy".ToUpper Then _Grupowanie_JakoSuma = True

                  Dim Kraje_Slownik As New Dictionary(Of String, String)

                  ' Country names, trimmed and uppercased, map to country codes. A duplicate name
                  ' makes Add throw and ends the branch; a country missing from this dictionary
                  ' makes the lookups below throw, and that single row then falls into the diet
                  ' catch.
                  For Each _Kraj As DataRow In JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Kra_Nazwa, Kra_Kod", "CDN.Kraje", "", "", True, 0).Rows
                     Kraje_Slownik.Add(_Kraj("Kra_Nazwa").Trim.ToUpper, _Kraj("Kra_Kod").Trim.ToUpper)
                  Next

                  Dim AtrybutyPlacoweNaPracownika As New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class

                  ' All employees are loaded once, and each row is matched in memory with
                  ' DataTable.Select, whose TRIM and string comparison work without another query.
                  Dim Pracownicy_Optima As DataTable = Tabela_Select("*, PRI_Kod as Pracownik", "CDN.Pracidx", "", "", False, 0)

                  For Each row As DataRow In dt.Rows
                     _Licznik = _Licznik + 1
                     If _Licznik > 10 Then
                        System.Windows.Forms.Application.DoEvents()
                        _Licznik = 0
                     End If
                     TSL_Status.Text = row("pracownik").ToString.Trim

                     Dim Pracownicy_Optima_Rows() As DataRow

                     If RB_Nazwisko.Checked = True Then
                        Pracownicy_Optima_Rows = Pracownicy_Optima.Select("trim(PRI_Nazwisko) + ' ' + trim(PRI_Imie1) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'")
                     ElseIf RB_PESEL.Checked = True Then
                        Pracownicy_Optima_Rows = Pracownicy_Optima.Select("trim(PRI_Pesel) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'")
                     ElseIf RB_Imie.Checked = True Then
                        Pracownicy_Optima_Rows = Pracownicy_Optima.Select("trim(PRI_Imie1) + ' ' + trim(PRI_Nazwisko) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "'")
                     Else
                        Pracownicy_Optima_Rows = Pracownicy_Optima.Select("trim(PRi_Kod) = '" & row("pracownik").ToString.Trim.Replace("'", "''") & "' ")
                     End If

                     If Pracownicy_Optima_Rows.Length > 0 Then
                        Try
                           Dim _CDNKadry_ListaPracownikow As CDNPrac.Pracownicy = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.Pracownicy")

                           Dim Prac As CDNPrac.Pracownik = _CDNKadry_ListaPracownikow("PRA_Kod = '" & Pracownicy_Optima_Rows(0)("Pracownik").ToString.Trim & "'")

                           Dim _Dieta As CDNPrac.PracDieta = New CDNPrac.PracDieta
                           Dim _DataOd As Date = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(row("wyplacaj od"), "")
                           Dim _DataDo As Date = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(row("wyplacaj do"), "")

                           ' Monthly grouping ignores the country: the diet with an empty country
                           ' whose period starts in _DataOd's year and month is reused, or else a
                           ' new one is created.
                           If _Grupowanie = True Then
                              Try
                                 Dim _PracDieta As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("pdi_pdiid", "CDN.PracDiety", "PDI_PraId = " & Prac.ID & " and PDI_Kraj = ''  and " & " year(PDI_OkresOd) = " & Year(_DataOd) & " and month(PDI_OkresOd) = " & Month(_DataOd) & " ", "", False, 0)
                                 If _PracDieta.Rows.Count > 0 Then
                                    _Dieta = Prac.PracDiety(" pdi_pdiid= " & _PracDieta.Rows(0)("pdi_pdiid"))
                                 Else
                                    _Dieta = Prac.PracDiety.AddNew
                                    _Dieta.Kraj = ""
                                    If _Grupowanie_JakoSuma = True Then
                                       ' The day of the month comes from Prac.PracDiety.Count + 1
                                       ' as read after AddNew, in two digits; if Count returns 3,
                                       ' the period becomes day 04 of _DataOd's month, and OkresDo
                                       ' equals OkresOd.
                                       _Dieta.OkresOd = Format(_DataOd, "yyyy-MM-" & Format(Prac.PracDiety.Count + 1, "00"))
                                       _Dieta.OkresDo = _Dieta.OkresOd
                                    Else
                                       _Dieta.OkresOd = Format(_DataOd, "yyyy-MM-01")
                                       ' The last day of the month is found as the first day of
                                       ' the next month minus one day; for _DataOd in February of
                                       ' a leap year this yields 29, so the period runs from day
                                       ' 01 to day 29.
                                       _Dieta.OkresDo = Format(_DataOd, "yyyy-MM-" & Format(CDate(Format(_DataOd.AddMonths(1), "yyyy-MM-01")).AddDays(-1), "dd"))
                                    End If

                                 End If
                              Catch ex As Exception
                                 ' If the lookup or setup fails, the error is logged and a new
                                 ' single-day diet is created in the same way as the
                                 ' separate-entry layout.
                                 JK_Bibliotekax_4.Module_LOG.LOG_Zapisz_do_LOGu("Błąd! => (Zapis_Danych - RB_Diety) " & ex.Message, "", "Ścieżka do plików LOG")
                                 _Dieta = Prac.PracDiety.AddNew

                                 _Dieta.Kraj = ""
                                 _Dieta.OkresOd = Format(_DataOd, "yyyy-MM-" & Format(Prac.PracDiety.Count + 1, "00"))
                                 _Dieta.OkresDo = _Dieta.OkresOd
                              End Try


                           Else
                              'jesli ma grupowac to tu jeszcze sprawdzenie kraju i ewentualnie grupowanie po
                              If _Grupowanie_Kraj = True Then
                                 'sprawdz, czy pracownik ma juz diete typu Kraj na zadany okres
                                 Dim _PracDieta As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("pdi_pdiid", "CDN.PracDiety", "PDI_PraId = " & Prac.ID & " and PDI_Kraj = '" & Kraje_Slownik(row("Kraj").ToString.Trim.ToUpper) & "'  and " & " year(PDI_OkresOd) = " & Year(_DataOd) & " and month(PDI_OkresOd) = " & Month(_DataOd) & " ", "", False, 0)
                                 ' Grouping by country reuses a diet whose country code and
                                 ' starting month match; otherwise a new one gets the code and
                                 ' either a single-day or a whole-month period.
                                 If _PracDieta.Rows.Count > 0 Then
                                    _Dieta = Prac.PracDiety(" pdi_pdiid= " & _PracDieta.Rows(0)("pdi_pdiid"))
                                 Else

                                    _Dieta = Prac.PracDiety.AddNew
                                    _Dieta.Kraj = Kraje_Slownik(row("Kraj").ToString.Trim.ToUpper)

                                    If _Grupowanie_JakoSuma = True Then
                                       _Dieta.OkresOd = Format(_DataOd, "yyyy-MM-" & Format(Prac.PracDiety.Count + 1, "00"))
                                       _Dieta.OkresDo = _Dieta.OkresOd
                                    Else
                                       _Dieta.OkresOd = Format(_DataOd, "yyyy-MM-01")
                                       _Dieta.OkresDo = Format(_DataOd, "yyyy-MM-" & Format(CDate(Format(_DataOd.AddMonths(1), "yyyy-MM-01")).AddDays(-1), "dd"))
                                    End If
                                 End If
                              Else
                                 ' Without grouping, each row becomes its own diet. When "wyplacaj
                                 ' od" is later than "wyplacaj do", the end falls back to the last
                                 ' day of the start month; for example, a start on the 20th and an
                                 ' end on the 5th give the end of the start month.
                                 _Dieta = Prac.PracDiety.AddNew

                                 _Dieta.Kraj = Kraje_Slownik(row("Kraj").ToString.Trim.ToUpper)
                                 _Dieta.OkresDo = Format(IIf(_DataOd > _DataDo, CDate(Format(_DataOd, "yyyy-MM-01")).AddMonths(1).AddDays(-1), _DataDo), "yyyy-MM-dd")
                                 _Dieta.OkresOd = _DataOd
                              End If

                           End If

                           ' The row's amount is added to KwotaDiety, so a reused diet accumulates
                           ' the amounts of all its rows. Dots become commas, as elsewhere.
                           _Dieta.KwotaDiety = _Dieta.KwotaDiety + CDbl(row("wartość").ToString.Replace(".", ","))
                           JK_Module_Optima.JK_OPT_Sesja.Save()

                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(row("pracownik").ToString.Trim & " okres od: " & Format(_DataOd, "yyyy-MM-dd") & " okres do: " & Format(_DataDo, "yyyy-MM-dd") & " kraj: " & row("Kraj") & " - zaimportowano.", False, "", False, False)
                           ' A new session follows every saved row and every failed one.
                           JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession

                        Catch ex As Exception
                           JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession
                           JK_Bibliotekax_4.Module_LOG.LOG_Zapisz_do_LOGu("Błąd! => (Zapis_Danych - RB_Diety) szukany PRA_Kod = '" & row("pracownik").ToString.Trim & "' " & ex.Message, "", "Ścieżka do plików LOG")
                           JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd importu diety: " & ex.Message, False, "", False, False)
                        End Try

                     Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#Pbrak pracownika " & row("pracownik").ToString.Trim & " - pominięto!", False, "", False, False)
                     End If

                  Next
                  ' Called once after the whole loop here, not per row.
                  JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

               Else
                  Label_Ostatnio.Text = JK_Bibliotekax_4.JK_Module1._Bledy_Ostatni_Komunikat
               End If
               JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#ZKoniec importu.", False, "", False, False)
               TSL_Status.Text = "Koniec importu."
            Else
               ' Cleared before the payroll-additions import, which is the branch used when no
               ' other type is checked.
               _Importuj_Jako_Aktualizacja = False

               ' This login passes Nothing where the other branches pass a local variable.
               If JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;PK", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_Module_Optima.JK_OPT_Login, False, Nothing, False) = True Then

                  JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession


                  For Each R As DataRow In dt.Rows
                     Dim _Odpowiedz As String = "zaimportowano"
                     _Licznik = _Licznik + 1
                     If _Licznik > 10 Then
                        System.Windows.Forms.Application.DoEvents()
                        _Licznik = 0
                     End If

                     ' Rows flagged with the mapping error text get an empty status and jump
                     ' straight to the end of the loop body, skipping every lookup.
                     If InStr(CStr(R("dodatek")), "błąd odszukania mapowania składnika płacowego ") > 0 Then
                        JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        R("status") = ""
                        GoTo nastepny_rekord_dodatku
                     End If

                     Dim _Tabela_Pracownicy As DataTable

                     If RB_Nazwisko.Checked = True Then
                        ' Unlike the summary branch, this lookup returns PRI_PraId, and the
                        ' employee object is later loaded by PRA_PraID.
                        _Tabela_Pracownicy = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_PraId as Pracownik", "CDN.Pracidx", "rtrim(PRI_Nazwisko) + ' ' + rtrim(PRI_Imie1) = '" & R("pracownik").Trim.Replace("'", "''") & "'", "", False, 0)
                     ElseIf RB_PESEL.Checked = True Then
                        _Tabela_Pracownicy = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_PraId as Pracownik", "CDN.Pracidx", "rtrim(PRI_Pesel) = '" & R("pracownik").Trim.Replace("'", "''") & "'", "", False, 0)
                     ElseIf RB_Imie.Checked = True Then
                        _Tabela_Pracownicy = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_PraId as Pracownik", "CDN.Pracidx", "rtrim(PRI_Imie1) + ' ' + rtrim(PRI_Nazwisko) = '" & R("pracownik").Trim.Replace("'", "''") & "'", "", False, 0)
                     Else
                        _Tabela_Pracownicy = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("PRI_PraId as Pracownik", "CDN.Pracidx", "rtrim(PRi_Kod) = '" & R("pracownik").Trim.Replace("'", "''") & "' ", "", False, 0)
                     End If

                     Dim Pracownicy_Optima_Rows() As DataRow = _Tabela_Pracownicy.Select()

                     If Pracownicy_Optima_Rows.Length > 0 Then

                        ' The payroll type is matched on TWP_Skrot unless
                        ' _Pobieraj_Nazwy_Dodatkow_OPT is True, in which case TWP_Nazwa is used.
                        ' "#" in the file becomes ".", so a cell "A#B" matches a type named "A.B".
                        Dim dt_TypWyplata As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("TWP_TwpId, TWP_Skrot, TWP_Nazwa", "CDN.TypWyplata", "rtrim(" & IIf(_Pobieraj_Nazwy_Dodatkow_OPT = False, "TWP_Skrot", "TWP_Nazwa") & ")='" & R("dodatek").ToString.Replace("#", ".").Trim.Replace("'", "''") & "'", "", False, 0)
                        If dt_TypWyplata.Rows.Count > 0 Then
                           Try
                              ' Each row works in a new session, so Save commits only this row's
                              ' addition.
                              JK_Module_Optima.JK_OPT_Sesja = JK_Module_Optima.JK_OPT_Login.CreateSession
                              Dim _CDNKadry_ListaPracownikow As CDNPrac.Pracownicy = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.Pracownicy")
                              Dim Prac As CDNPrac.Pracownik = _CDNKadry_ListaPracownikow("PRA_PraID = " & Pracownicy_Optima_Rows(0)("Pracownik") & " ")
                              Dim _Skl_Wyn_Pracownik As CDNPrac.DodatekClass
                              Dim _Skl_Wyn_SkladnikWynagrodzen As CDNPlcfg.TypSkladnika

                              Try
                                 ' The addition is looked up on the first history record by name:
                                 ' the payroll type's name when _Pobieraj_Nazwy_Dodatkow_OPT is
                                 ' True, otherwise the row's "nazwa" column. If this lookup
                                 ' throws, the catch below creates a new addition.
                                 _Skl_Wyn_Pracownik = Prac.Historia(0).Pracownik.Dodatki.Item("DOD_Nazwa = '" & IIf(_Pobieraj_Nazwy_Dodatkow_OPT = True, dt_TypWyplata.Rows(0)("TWP_Nazwa"), R("nazwa").ToString.Replace("#", ".").Trim.Replace("'", "''")) & "'")
                                 _Skl_Wyn_SkladnikWynagrodzen = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDNPlcfg.TypySkladnikow").Item("TWP_TwpId= " & dt_TypWyplata.Rows(0)("TWP_TwpId"))

                                 Dim _Historia As CDNBase.ClientCollectionClass = _Skl_Wyn_Pracownik.Historia
                                 Dim DodHis As CDNPrac.DodatekHisClass

                                 Try
                                    ' The filter selects a history entry whose validity lies
                                    ' within the row's payout period; the dates go in as the
                                    ' cells' own text.
                                    Dim _Warunek_Where As String = " DOH_WaznyOd >= '" & R("wyplacaj od") & "' and " & " DOH_WaznyDo <= '" & R("wyplacaj do") & "' "

                                    DodHis = _Historia(_Warunek_Where)

                                    ' When a matching entry exists, the file values are added to
                                    ' the stored ones, and empty cells leave their value
                                    ' unchanged.
                                    If IsDBNull(R("wartość 1")) = False Then DodHis.Wartosc1 = DodHis.Wartosc1 + CDbl(R("wartość 1").ToString.Replace(".", ","))
                                    If IsDBNull(R("wartość 2")) = False Then DodHis.Wartosc2 = DodHis.Wartosc2 + CDbl(R("wartość 2").ToString.Replace(".", ","))

                                 Catch ex As Exception
                                    ' With no matching entry, a new one is created for the payout
                                    ' period, tied to the payroll type, and named after it.
                                    DodHis = _Skl_Wyn_Pracownik.Historia.AddNew
                                    Dim _Skladnik As CDNWypb.WypZrodloExt = DodHis.Skladnik
                                    _Skladnik.TypSkladnika = _Skl_Wyn_SkladnikWynagrodzen

                                    DodHis.Okres.Od = CDate(R("wyplacaj od"))
                                    DodHis.Wazny.Od = CDate(R("wyplacaj od"))
                                    DodHis.Wazny.Do = CDate(R("wyplacaj do"))

                                    DodHis.Nazwa = _Skl_Wyn_SkladnikWynagrodzen.Nazwa

                                    If IsDBNull(R("wartość 1")) = False Then DodHis.Wartosc1 = CDbl(R("wartość 1").ToString.Replace(".", ","))
                                    If IsDBNull(R("wartość 2")) = False Then DodHis.Wartosc2 = CDbl(R("wartość 2").ToString.Replace(".", ","))

                                    ' When a payroll list symbol is typed, only an active document
                                    ' definition with that symbol is attached; an empty box
                                    ' attaches none.
                                    If ComboBox_Lista.Text.Trim <> "" Then
                                       Dim _DefDokId As CDNHeal.DefinicjaDokumentu = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and (DDf_Klasa = 600 or DDf_Klasa = 400) and " & " DDf_Symbol = '" & ComboBox_Lista.Text.Replace("'", "''") & "' ")

                                       DodHis.ListaPlacSymbol = _DefDokId
                                    End If

                                 End Try
                                 JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                              Catch ex As Exception
                                 ' A brand-new addition takes its first history entry,
                                 ' Historia(0), instead of adding one, and its values are set from
                                 ' the row rather than accumulated.
                                 _Skl_Wyn_Pracownik = Prac.Historia(0).Pracownik.Dodatki.AddNew
                                 _Skl_Wyn_SkladnikWynagrodzen = JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDNPlcfg.TypySkladnikow").Item("TWP_TwpId= " & dt_TypWyplata.Rows(0)("TWP_TwpId"))

                                 Dim DodHis As CDNPrac.DodatekHisClass = _Skl_Wyn_Pracownik.Historia(0)
                                 Dim _Skladnik As CDNWypb.WypZrodloExt = DodHis.Skladnik
                                 _Skladnik.TypSkladnika = _Skl_Wyn_SkladnikWynagrodzen

                                 DodHis.Wazny.Od = CDate(R("wyplacaj od"))
                                 DodHis.Wazny.Do = CDate(R("wyplacaj do"))

                                 DodHis.Nazwa = _Skl_Wyn_SkladnikWynagrodzen.Nazwa

                                 If IsDBNull(R("wartość 1")) = False Then DodHis.Wartosc1 = CDbl(R("wartość 1").ToString.Replace(".", ","))
                                 If IsDBNull(R("wartość 2")) = False Then DodHis.Wartosc2 = CDbl(R("wartość 2").ToString.Replace(".", ","))

                                 If ComboBox_Lista.Text.Trim <> "" Then
                                    Dim _DefDokId As CDNHeal.DefinicjaDokumentu = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and (DDf_Klasa = 600 or DDf_Klasa = 400) and " & " DDf_Symbol = '" & ComboBox_Lista.Text.Replace("'", "''") & "' ")
                                    DodHis.ListaPlacSymbol = _DefDokId
                                 End If

                                 JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                              End Try

                              ' Every path names the addition after its payroll type before
                              ' saving.
                              _Skl_Wyn_Pracownik.Nazwa = _Skl_Wyn_SkladnikWynagrodzen.Nazwa

                              JK_Module_Optima.JK_OPT_Sesja.Save()
                              JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                              ' "zaimportowano" is written only after Save returns without
                              ' throwing.
                              R("status") = _Odpowiedz

                           Catch ex As Exception
                              JK_Bibliotekax_4.Module_JK_Funkcje.oo()

                              ' A failure anywhere in lookup, creation or Save marks the row
                              ' "niepowodzenie" and logs the message, and the loop continues.
                              _Odpowiedz = "niepowodzenie"
                              R("status") = _Odpowiedz
                              JK_Bibliotekax_4.Module_LOG.LOG_Zapisz_do_LOGu("Błąd! => " & ex.Message, "", "Ścieżka do plików LOG")
                           End Try

                           JK_Bibliotekax_4.Module_JK_Funkcje.oo()

                        Else
                           ' _Odpowiedz still holds "zaimportowano", so Replace empties it and the
                           ' status becomes a line break followed by "brak dodatku : " and the
                           ' addition name with "#" turned into ".".
                           _Odpowiedz = Replace(_Odpowiedz, "zaimportowano", "") & vbNewLine & "brak dodatku : " & R("dodatek").ToString.Replace("#", ".").Trim
                           R("status") = _Odpowiedz
                        End If
                     Else
                        R("status") = "pominięto!" & vbNewLine & "brak pracownika"
                     End If

' Target of the jump for flagged rows, so they too pass through DoEvents.
nastepny_rekord_dodatku:
                     Application.DoEvents()
                  Next
               End If

            End If

            ' Rebinding refreshes the grid with the statuses written by the branch.
            DGV_Dane.DataSource = dt.DefaultView

         Catch ex As Exception
            ' Shown in the label instead of a dialog, so the user sees why the branch stopped
            ' early.
            Label_Ostatnio.Text = "nie udało się zapisać danych! " & ex.Message
         End Try
         ' The grid is hidden while it is rebound and its rows resized, then shown again.
         DGV_Dane.Visible = False

         If dt.Columns("status") IsNot Nothing Then
            ' Dispose leaves the column in dt.Columns, so the status texts stay visible after the
            ' rebinding.
            dt.Columns("status").Dispose()
            DGV_Dane.DataSource = dt.DefaultView
         End If

         DGV_Dane.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
         DGV_Dane.Visible = True
      Else
         ' Demo mode ends here without touching the grid or the data.
         JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Biały, JK_Funkcje_Graficzne._Ikona.Information, "", "||Wersja DEMO nie zapisuje danych do Optimy!", "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
      End If
      ' Runs for demo and full runs alike and restores the state set at the start.
      TS_ProgressBar.Visible = False
      JK_Bibliotekax_4.Module_JK_Funkcje.JK_Powiedz(False)
   End Sub

End Class
