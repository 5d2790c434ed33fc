''' <summary>"Rozpocznij import" for each type, its settings, and the demo refusal.</summary>
Public Class Zapis_Tests

    ''' <summary>Reads Plik in the type chosen by Wybierz, then imports it with the licence flag set by the test.</summary>
    Private Shared Sub Importuj(F As Form1, Plik As String)
        Wczytaj(F, Plik)
        ' Importuj clears the demo flag after loading. Wersja_demo_odmawia_zapisu loads the same
        ' way but clicks without clearing it, and expects the refusal.
        Module_JK_Licencja._Czy_Wersja_Demo = False
        F.Button_Zapisz.PerformClick()
    End Sub

    ''' <summary>
    ''' Each result row becomes one pipe-joined string. Dates use yyyy-MM-dd HH:mm, so time-only
    ''' columns show the 1899-12-30 base date. Other values go through ToString, which gives the
    ''' comma decimals in the expected strings (100,5) and an empty field for DBNull.
    ''' </summary>
    Private Shared Function Wiersze(Sql As String) As String()
        Return Baza(Sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, Format(v, "yyyy-MM-dd HH:mm"), v.ToString)))).ToArray
    End Function

    <Fact>
    Public Sub Czas_pracy_zapisany_w_dniach_i_godzinach_pracy()
        Nowy_Test()
        ' Hour rows are deleted before the day rows they reference through PGR_PprId.
        Baza("DELETE FROM CDN.PracPracaDniGodz; DELETE FROM CDN.PracPracaDni")
        ' Adam Obcy with id 9 has no matching employee, so his driver exercises the skip path
        ' while Jan's day is stored.
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Dzien_4T("2026-03-02", "P", "06:00", "16:00", "cp_jazda", "120", "cp_inna_praca", "90")),
                        Kierowca_4T("9", "Adam", "Obcy", "X9", Dzien_4T("2026-03-02", "P", "06:00", "16:00", "cp_jazda", "60")))
        Run(Sub()
                Dim F = Otworz_Form1()
                Importuj(F, P)
                ' Jan's single day yields two grid rows, one per activity, and Adam yields one
                ' multi-line skip status.
                Assert.Equal({"zaimportowano", "zaimportowano", "pominięto!" & vbNewLine & "brak pracownika"}, Kolumna(F, "status"))
                F.Close()
            End Sub)
        ' Activities are laid end to end from the day's 06:00 start: 120 minutes of driving gives
        ' 06:00–08:00 in zone 1, then 90 minutes of other work gives 08:00–09:30 in zone 2. The
        ' 16:00 end from the file appears in neither stored hour row.
        Assert.Equal({"1|2026-03-02 00:00|1|1899-12-30 06:00|1899-12-30 08:00|1", "1|2026-03-02 00:00|2|1899-12-30 08:00|1899-12-30 09:30|2"},
                     Wiersze("SELECT PPR_PraId, PPR_Data, PGR_Lp, PGR_OdGodziny, PGR_DoGodziny, PGR_Strefa FROM CDN.PracPracaDni INNER JOIN CDN.PracPracaDniGodz ON PGR_PprId = PPR_PprId ORDER BY PGR_Lp"))
    End Sub

    <Fact>
    Public Sub Nieobecnosci_zapisane_procedura()
        Nowy_Test()
        Baza("DELETE FROM CDN.PracNieobec")
        ' Each absence row carries employee data, the absence code and an inclusive date range;
        ' the second row belongs to a person absent from Optima.
        Dim P = Nieobecnosci_4T("1", "Jan", "Kowalski", "K001", "UW", "2026-03-02", "2026-03-06", "9", "Adam", "Obcy", "X9", "UW", "2026-03-02", "2026-03-02")
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Nieobecnosci.Checked = True
                Importuj(F, P)
                ' The absence import reports a skip on one line with the surname and first name,
                ' unlike the multi-line status of the working-time import.
                Assert.Equal({"zaimportowano", "pominięto! brak pracownika (Obcy Adam)"}, Kolumna(F, "status"))
                F.Close()
            End Sub)
        ' Only Jan's absence reaches PracNieobec, with UW stored as type id 1 over the whole 2–6
        ' March range.
        Assert.Equal({"1|1|2026-03-02 00:00|2026-03-06 00:00"}, Wiersze("SELECT PNB_PraId, PNB_TnbId, PNB_OkresOd, PNB_OkresDo FROM CDN.PracNieobec"))
    End Sub

    <Fact>
    Public Sub Dodatek_zapisany_z_historia_a_z_nazwami_z_Optimy_dopisany_do_niej()
        Nowy_Test()
        Baza("DELETE FROM CDN.DodHist; DELETE FROM CDN.Dodatki")
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "100.50"})),
                        Kierowca_4T("9", "Adam", "Obcy", "X9", Placa_4T("2026-03-01", "2026-03-31", {"7", "1"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Dodatki.Checked = True
                ' The selected payroll list "Z" ends up as DOH_ListaPlacSymbol of the history
                ' entry.
                F.ComboBox_Lista.SelectedItem = "Z"
                Importuj(F, P)
                Assert.Equal({"zaimportowano", "pominięto!" & vbNewLine & "brak pracownika"}, Kolumna(F, "status"))
                F.Close()
            End Sub)
        Dim Dodatek As String = "SELECT DOD_PraId, DOD_Nazwa, DOH_TwpId, DOH_ListaPlacSymbol, DOH_WaznyOd, DOH_WaznyDo, DOH_Wartosc1 FROM CDN.Dodatki INNER JOIN CDN.DodHist ON DOH_DodId = DOD_DodId"
        ' The component code 7 from the file is stored under the Optima name "Stawka miesięczna"
        ' with type id 1, and 100.50 appears as 100,5.
        Assert.Equal({"1|Stawka miesięczna|1|Z|2026-03-01 00:00|2026-03-31 00:00|100,5"}, Wiersze(Dodatek))
        ' From here names come from Optima and existing components are matched by name, so the
        ' file can give the name instead of the code.
        JK_Rejestry.Rejestr_Zapisz("Pobieraj nazwy dodatków z <Optimy/Pliku>", "Optimy", False)
        JK_Rejestry.Rejestr_Zapisz("Odszukuj dodatki w OPT po <Skrót/Nazwa>", "Nazwa", False)
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Dodatki.Checked = True
                Importuj(F, Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"Stawka miesięczna", "100.50"}))))
                ' The same person, name and period adds to the existing history entry: 100.50 +
                ' 100.50 = 201. No second row is created, and the entry keeps list Z although this
                ' form never selected it.
                Assert.Equal({"1|Stawka miesięczna|1|Z|2026-03-01 00:00|2026-03-31 00:00|201"}, Wiersze(Dodatek))
                ' A new period of the same component without a payroll list: a new history entry, not a second component.
                F.ComboBox_Lista.SelectedItem = ""
                Importuj(F, Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-04-01", "2026-04-30", {"Stawka miesięczna", "80"}))))
                F.Close()
            End Sub)
        ' Both periods hang off one Dodatki row; the April entry has an empty list symbol.
        Assert.Equal({"1|Stawka miesięczna|1|Z|2026-03-01 00:00|2026-03-31 00:00|201", "1|Stawka miesięczna|1||2026-04-01 00:00|2026-04-30 00:00|80"}, Wiersze(Dodatek & " ORDER BY DOH_WaznyOd"))
    End Sub

    ''' <summary>
    ''' Header plus three data rows: Jan twice in March 2026, and Obcy Adam, who has no employee.
    ''' The extra "7" column becomes an attribute class of its own.
    ''' </summary>
    Private Shared ReadOnly Atrybuty_ST As String() = {"Nazwisko;Okres;Wartość diet;7", "Kowalski Jan;03.2026;123,45;1", "Kowalski Jan;03.2026;10;0", "Obcy Adam;03.2026;5;0"}

    <Fact>
    Public Sub Atrybuty_zapisane_z_historia_okresu_i_zgrupowane()
        Nowy_Test()
        Baza("DELETE FROM CDN.OAtrybutyHist; DELETE FROM CDN.OAtrybuty")
        Dim P = Plik_ST(Atrybuty_ST)
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_SuperTacho.Checked = True
                F.RB_Atrybuty.Checked = True
                Importuj(F, P)
                ' The SuperTacho path reports through the log rather than a status column, and the
                ' log must finish with the end marker.
                Assert.Contains("brak pracownika Obcy Adam - pominięto!", Dziennik())
                Assert.EndsWith("Koniec importu.", Dziennik().TrimEnd)
                F.Close()
            End Sub)
        ' With grouping on, Jan's two March rows merge into one history entry per attribute: diets
        ' 123,45 + 10 = 133,45. The "03.2026" period expands to 1–31 March.
        Assert.Equal({"1|7|2026-03-01 00:00|2026-03-31 00:00|1", "1|Wartość diet|2026-03-01 00:00|2026-03-31 00:00|133,45"},
                     Wiersze("SELECT OAT_PrcId, OAT_NazwaKlasy, OAH_OkresOd, OAH_OkresDo, OAH_Wartosc FROM CDN.OAtrybuty INNER JOIN CDN.OAtrybutyHist ON OAH_OatId = OAT_OatId ORDER BY OAT_NazwaKlasy"))
    End Sub

    <Fact>
    Public Sub Atrybuty_bez_grupowania_maja_osobne_wpisy_historii()
        Nowy_Test()
        Baza("DELETE FROM CDN.OAtrybutyHist; DELETE FROM CDN.OAtrybuty")
        ' With grouping off, each source row keeps its own history entry under the same attribute.
        JK_Rejestry.Rejestr_Zapisz("Czy grupować atrybuty <Tak/Nie>", "Nie", False)
        Dim P = Plik_ST(Atrybuty_ST)
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_SuperTacho.Checked = True
                F.RB_Atrybuty.Checked = True
                Importuj(F, P)
                F.Close()
            End Sub)
        Assert.Equal({"10", "123,45"}, Wiersze("SELECT OAH_Wartosc FROM CDN.OAtrybutyHist INNER JOIN CDN.OAtrybuty ON OAH_OatId = OAT_OatId WHERE OAT_NazwaKlasy = 'Wartość diet' ORDER BY OAH_Wartosc"))
    End Sub

    <Fact>
    Public Sub Diety_zsumowane_do_jednej_pozycji_albo_wedlug_kraju()
        Nowy_Test()
        Baza("DELETE FROM CDN.PracDiety")
        ' The empty first array means no pay components; the second lists country and amount pairs
        ' for diets.
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {}, {"D", "200.00", "A", "50.25"})),
                        Kierowca_4T("9", "Adam", "Obcy", "X9", Placa_4T("2026-03-01", "2026-03-31", {}, {"D", "1"})))
        Dim Diety As String = "SELECT PDI_PraId, PDI_Kraj, PDI_OkresOd, PDI_OkresDo, PDI_KwotaDiety FROM CDN.PracDiety ORDER BY PDI_Kraj"
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Diety.Checked = True
                Importuj(F, P)
                Assert.Contains("brak pracownika Obcy Adam - pominięto!", Dziennik())
                ' Summing into one item leaves the country blank: 200.00 + 50.25 = 250,25.
                Assert.Equal({"1||2026-03-01 00:00|2026-03-31 00:00|250,25"}, Wiersze(Diety))
                Baza("DELETE FROM CDN.PracDiety")
                JK_Rejestry.Rejestr_Zapisz("Czy sumować diety do jednej pozycji dla pracownika <Tak/Nie>", "Nie", False)
                ' Clicking again reuses the rows already loaded in the form, now under the
                ' per-country setting, which splits them into A 50,25 and D 200.
                F.Button_Zapisz.PerformClick()
                Assert.Equal({"1|A|2026-03-01 00:00|2026-03-31 00:00|50,25", "1|D|2026-03-01 00:00|2026-03-31 00:00|200"}, Wiersze(Diety))
                ' Identification by PESEL (SuperTacho's first column).
                Baza("DELETE FROM CDN.PracDiety")
                JK_Rejestry.Rejestr_Zapisz("Czy sumować diety do jednej pozycji dla pracownika <Tak/Nie>", "Tak", False)
                F.RB_SuperTacho.Checked = True
                F.RB_Diety.Checked = True
                F.RB_PESEL.Checked = True
                ' This file has a single row keyed by PESEL instead of a name, and resolves to the
                ' same employee 1.
                Importuj(F, Plik_ST("Pesel;Okres;Wartość diet", "80010112345;03.2026;123,45"))
                Assert.Equal({"1||2026-03-01 00:00|2026-03-31 00:00|123,45"}, Wiersze(Diety))
                ' A country unknown to Optima fails its own row only; the next row's save doesn't carry its half-made entry.
                Baza("DELETE FROM CDN.PracDiety")
                JK_Rejestry.Rejestr_Zapisz("Czy sumować diety do jednej pozycji dla pracownika <Tak/Nie>", "Nie", False)
                JK_Rejestry.Rejestr_Zapisz("Czy sumować diety wg kraju dla pracownika <Tak/Nie>", "Nie", False)
                F.RB_4Trans.Checked = True
                F.RB_Diety.Checked = True
                F.RB_Nazwisko.Checked = True
                ' The handler answers the input dialog raised during the import with "Iksland" and
                ' OK, so the test runs without user input.
                Odpowiedz_Na(Of JK_Form_Wprowadz)(Sub(o)
                                                      o.TextBox.Text = "Iksland"
                                                      o.DialogResult = DialogResult.OK
                                                  End Sub)
                Importuj(F, Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {}, {"XX", "10", "D", "200.00"}))))
                ' Even with the prompt answered, XX leaves no row, and the following D row is
                ' saved with only its own 200.
                Assert.Equal({"1|D|2026-03-01 00:00|2026-03-31 00:00|200"}, Wiersze(Diety))
                F.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub Wersja_demo_odmawia_zapisu()
        Nowy_Test()
        Baza("DELETE FROM CDN.PracDiety")
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {}, {"D", "200.00"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Diety.Checked = True
                ' Wczytaj plus a click, without clearing _Czy_Wersja_Demo as Importuj does, drives
                ' the save into the demo refusal.
                Wczytaj(F, P)
                F.Button_Zapisz.PerformClick()
                ' Each message has a prefix before " | ", which is cut away. Exactly one message,
                ' the refusal, must have been shown.
                Assert.Equal({" | Wersja DEMO nie zapisuje danych do Optimy!"}, Komunikaty.Select(Function(k) k.Substring(k.IndexOf(" | "))))
                ' No status column means the save stopped before processing any grid row.
                Assert.Null(F.dt.Columns("status"))
                F.Close()
            End Sub)
        ' Checked outside Run, the table must still be empty after the form closes.
        Assert.Empty(Baza("SELECT * FROM CDN.PracDiety").Rows)
    End Sub

End Class
