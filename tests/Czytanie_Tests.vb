''' <summary>Reading each source and type into the grid, the mapping, and the readers' rules.</summary>
Public Class Czytanie_Tests

    ''' <summary>
    ''' Text the reader writes into the zone column when a 4Trans zone is not found in the
    ''' dictionary; the zone's name follows it on a new line.
    ''' </summary>
    Private Const Brak_Strefy As String = "błąd odszukania strefy pracy"

    ''' <summary>
    ''' Each zone element of a day becomes one row, and each zone starts where the previous one on
    ''' that day ended.
    ''' </summary>
    <Fact>
    Public Sub Czas_pracy_4Trans_laczy_strefy_dnia_i_odszukuje_je_w_slowniku()
        Nowy_Test()
        ' Worked example: 06:00 plus 120 minutes of cp_jazda gives 06:00 to 08:00, then 90 minutes
        ' of cp_inna_praca gives 08:00 to 09:30; the second day starts again from its own 08:00.
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001",
                                    Dzien_4T("2026-03-02", "P", "06:00", "16:00", "cp_jazda", "120", "cp_inna_praca", "90"),
                                    Dzien_4T("2026-03-07", "W", "08:00", "09:00", "cp_jazda", "60")))
        Run(Sub()
                Dim F = Otworz_Form1()
                Wczytaj(F, P)
                ' The driver's name is written as surname then first name on every row of that
                ' driver.
                Assert.Equal({"Kowalski Jan", "Kowalski Jan", "Kowalski Jan"}, Kolumna(F, "pracownik"))
                Assert.Equal({"2026-03-02", "2026-03-02", "2026-03-07"}, Kolumna(F, "data"))
                Assert.Equal({"06:00:00", "08:00:00", "08:00:00"}, Kolumna(F, "od"))
                Assert.Equal({"08:00:00", "09:30:00", "09:00:00"}, Kolumna(F, "do"))
                ' Zone names come out in upper case whatever case the file's element uses.
                Assert.Equal({"CP_JAZDA", "CP_INNA_PRACA", "CP_JAZDA"}, Kolumna(F, "strefa"))
                Assert.Equal({"P", "P", "W"}, Kolumna(F, "typ dnia"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' With default settings cp_nowa gives no row at all. Once the zone setting lists it, the row
    ''' exists but fails the dictionary lookup. The start-time setting then makes every zone start
    ''' at the day's start hour. The file-hours setting replaces each end with the day's end hour.
    ''' </summary>
    <Fact>
    Public Sub Czas_pracy_4Trans_strefy_z_ustawien_godziny_bez_lancucha_lub_z_pliku_i_nieznana_strefa()
        Nowy_Test()
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Dzien_4T("2026-03-02", "P", "06:00", "16:00", "cp_jazda", "120", "cp_nowa", "90")))
        Run(Sub()
                Dim F = Otworz_Form1()
                Wczytaj(F, P)
                ' Before the zone setting lists cp_nowa, only cp_jazda is read from the day.
                Assert.Equal({"CP_JAZDA"}, Kolumna(F, "strefa"))
                JK_Rejestry.Rejestr_Zapisz("Strefy czasu pracy (4T) (rozdzielone średnikiem)", "cp_jazda;cp_nowa", False)
                JK_Rejestry.Rejestr_Zapisz("(4T) Rozpoczynaj kolejną strefę pracy w dniu <od godziny rozpoczęcia pracy/od momentu zakończenia poprzedniej strefy>", "od godziny rozpoczęcia pracy", False)
                Wczytaj(F, P)
                Assert.Equal({"CP_JAZDA", Brak_Strefy & vbNewLine & " [CP_NOWA]"}, Kolumna(F, "strefa"))
                ' With zones starting at the day's start hour, "od" is the file's text "06:00" as
                ' written, without seconds.
                Assert.Equal({"06:00", "06:00"}, Kolumna(F, "od"))
                ' Each end is the start plus that zone's own minutes: 06:00 + 120 = 08:00 and
                ' 06:00 + 90 = 07:30, so the zones overlap rather than follow one another.
                Assert.Equal({"08:00:00", "07:30:00"}, Kolumna(F, "do"))
                JK_Rejestry.Rejestr_Zapisz("(4T) Używaj godzin rozpoczęcia i zakończenia pracy zapisanych w pliku, niezależnie od stref pracy <Tak/Nie>", "Tak", False)
                Wczytaj(F, P)
                ' With the file-hours setting on, both ends become the day's godz_do text, again
                ' without seconds.
                Assert.Equal({"16:00", "16:00"}, Kolumna(F, "do"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' A SuperTacho row's end is that day's start hour plus the time in the zone row; days marked
    ''' "-" give no row.
    ''' </summary>
    <Fact>
    Public Sub Czas_pracy_SuperTacho_liczy_koniec_od_rozpoczecia_dnia()
        Nowy_Test()
        Dim P = Czas_ST("Kowalski Jan", "Jazda", "7:45:00", "10:00:00")
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_SuperTacho.Checked = True
                Wczytaj(F, P)
                ' Czas_ST fills only the first two days of March, so exactly two rows come out,
                ' dated from the month line.
                Assert.Equal({"2026-03-01", "2026-03-02"}, Kolumna(F, "data"))
                Assert.Equal({"06:30:00", "06:30:00"}, Kolumna(F, "od"))
                ' Worked example: 06:30 + 7:45 = 14:15 and 06:30 + 10:00 = 16:30.
                Assert.Equal({"14:15:00", "16:30:00"}, Kolumna(F, "do"))
                Assert.Equal({"Jazda", "Jazda"}, Kolumna(F, "strefa"))
                ' The day type comes from the "Typ dnia" line at the same position; Czas_ST marks
                ' the second day "S".
                Assert.Equal({"P", "S"}, Kolumna(F, "typ dnia"))
                ' A month the date parser doesn't take ("MM.yyyy" after three characters) and a zone row shorter than the month.
                Wczytaj(F, Plik_ST("Kierowca;Nowak Anna", "Miesiąc;mc 04.2026", "Typ dnia;P;P;P", "Rozpoczęcie dnia;06:00;06:00;06:00", "Jazda;8:00:00;-"))
                ' The month text still yields the month's first day, and only the one day with a
                ' time gives a row.
                Assert.Equal({"2026-04-01"}, Kolumna(F, "data"))
                ' 06:00 + 8:00:00 = 14:00:00.
                Assert.Equal({"14:00:00"}, Kolumna(F, "do"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' A 4Trans absence gives one row from data_od to data_do, and its type is looked up in the
    ''' dictionary. The same import from SuperTacho is refused with a message and no rows.
    ''' </summary>
    <Fact>
    Public Sub Nieobecnosci_4Trans_z_typem_ze_slownika_a_SuperTacho_odmowa()
        Nowy_Test()
        Dim P = Nieobecnosci_4T("1", "Jan", "Kowalski", "K001", "UW", "2026-03-02", "2026-03-06",
                                "2", "Anna", "Nowak", "N002", "XX", "2026-03-09", "2026-03-09")
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Nieobecnosci.Checked = True
                Wczytaj(F, P)
                Assert.Equal({"Kowalski Jan", "Nowak Anna"}, Kolumna(F, "pracownik"))
                Assert.Equal({"2026-03-02", "2026-03-09"}, Kolumna(F, "od"))
                Assert.Equal({"2026-03-06", "2026-03-09"}, Kolumna(F, "do"))
                ' UW is found; XX is not, so its cell holds the error text with the symbol on a
                ' new line.
                Assert.Equal({"UW", "błąd odszukania nieobecności" & vbNewLine & " [XX]"}, Kolumna(F, "nieobecność"))
                F.RB_SuperTacho.Checked = True
                Wczytaj(F, Plik_ST("Kierowca;Kowalski Jan"))
                ' The refusal is the only message, so the SuperTacho file is not read into the
                ' grid at all.
                Assert.Equal({"nie importujemy nieobecności (ST)!"}, Komunikaty)
                Assert.Empty(F.dt.Rows)
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Pay components become rows. A zero amount is left out by default, and an unmapped code still
    ''' gives a row carrying an error text. The worker column follows the chosen identifier.
    ''' </summary>
    <Fact>
    Public Sub Dodatki_4Trans_zaokraglone_bez_zer_z_brakiem_mapowania_i_identyfikatorem_z_ustawien()
        Nowy_Test()
        ' Code pairs: 7 = 100.505, 12 = 0, 99 = 5, 98 = 1; only 12 is zero.
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "100.505", "12", "0", "99", "5", "98", "1"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Dodatki.Checked = True
                Wczytaj(F, P)
                Assert.Equal({"Kowalski Jan", "Kowalski Jan", "Kowalski Jan"}, Kolumna(F, "pracownik"))
                ' Code 7 is mapped; 99 and 98 are not, and they keep their file order.
                Assert.Equal({"7", "błąd odszukania mapowania składnika płacowego " & vbNewLine & "[99]", "błąd odszukania mapowania składnika płacowego " & vbNewLine & "[98]"}, Kolumna(F, "dodatek"))
                Assert.Equal({"Dodatek płacowy: 7", "Dodatek płacowy: 99", "Dodatek płacowy: 98"}, Kolumna(F, "nazwa"))
                ' 100.505 is rounded to two places and written with a decimal comma as 100,51;
                ' whole amounts lose their decimals.
                Assert.Equal({"100,51", "5", "1"}, Kolumna(F, "wartość 1"))
                Assert.Equal({"2026-03-01", "2026-03-01", "2026-03-01"}, Kolumna(F, "wyplacaj od"))
                ' The missing mappings yield a single message holding the list of 4Trans component
                ' numbers, not one message per code.
                Assert.Single(Komunikaty)
                Assert.Contains("Lista numerów składników płacowych 4Trans", Komunikaty(0))
                F.RB_Akronim.Checked = True
                Wczytaj(F, P)
                ' With the acronym option the worker column takes nr_sluzbowy by default.
                Assert.Equal("K001", Kolumna(F, "pracownik")(0))
                JK_Rejestry.Rejestr_Zapisz("Identyfikator pracownika używany jako akronim pracownika w Optimie", "kod_enova", False)
                Wczytaj(F, P)
                ' The kod_enova setting takes that element instead; Kierowca_4T writes it as "E"
                ' followed by the number.
                Assert.Equal("EK001", Kolumna(F, "pracownik")(0))
                JK_Rejestry.Rejestr_Zapisz("Identyfikator pracownika używany jako akronim pracownika w Optimie", "nazwisko_imie", False)
                Wczytaj(F, P)
                Assert.Equal("Kowalski Jan", Kolumna(F, "pracownik")(0))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' The same SuperTacho pay import reads a per-driver block file, a delegation list and an older
    ''' file with one column per component.
    ''' </summary>
    <Fact>
    Public Sub Dodatki_SuperTacho_w_trzech_ukladach_pliku()
        Nowy_Test()
        ' Nowak Anna's block holds only zero amounts, so only Kowalski Jan's two lines become
        ' rows; the "Razem do wypłacenia" totals give none.
        Dim Nowy = Plik_ST("Kierowca;Kowalski Jan;Firma;ABC", "Do wypłacenia za cały okres", "Premia;150,00", "7;1900,11", "Razem do wypłacenia;2050,11",
                           "Kierowca;Nowak Anna;Firma;ABC", "Do wypłacenia za cały okres", "Premia;0,00", "Razem do wypłacenia;0,00")
        Dim Delegacje = Plik_ST("Identyfikator zewnętrzny;Kierowca;Nr delegacji;Kraj docelowy;Data;Nazwa;Kwota;Waluta;Kurs waluty;Data kursu waluty;Tabela;Kwota w PLN",
                                "1;Nowak Anna;D/1;Niemcy;04-2026;Premia kierowcy;10;EUR;4,30;2026-04-30;A;43,00")
        Dim Stary = Plik_ST("Nazwisko;Okres;7;12", "Kowalski Jan;2026.05;1900,11;0,00", "Nowak Anna;2026.05;abc;1")
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_SuperTacho.Checked = True
                F.RadioButton_Dodatki.Checked = True
                ' The block file asks for dates in two dialogs. Each answer is used once: the
                ' first is set to 1 March 2026, the second is accepted as shown.
                Odpowiedz_Na(Of JK_Form_Wprowadz_Data)(Sub(d)
                                                           d.DateTimePicker1.Value = #3/1/2026#
                                                           d.DialogResult = DialogResult.OK
                                                       End Sub)
                Odpowiedz_Na(Of JK_Form_Wprowadz_Data)(Sub(d) d.DialogResult = DialogResult.OK)
                Wczytaj(F, Nowy)
                Assert.Equal({"Kowalski Jan", "Kowalski Jan"}, Kolumna(F, "pracownik"))
                Assert.Equal({"Premia", "7"}, Kolumna(F, "dodatek"))
                ' 150,00 loses its zero decimals, while 1900,11 stays as written.
                Assert.Equal({"150", "1900,11"}, Kolumna(F, "wartość 1"))
                Assert.Equal({"2026-03-31", "2026-03-31"}, Kolumna(F, "wyplacaj do"))
                Wczytaj(F, Delegacje)
                ' The delegation's month "04-2026" gives 1 to 30 April, and the value is the PLN
                ' amount 43,00 rather than the 10 EUR.
                Assert.Equal({"Nowak Anna|2026-04-01|2026-04-30|Premia|Premia kierowcy|43"},
                             F.dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("pracownik"), r("wyplacaj od"), r("wyplacaj do"), r("dodatek"), r("nazwa"), r("wartość 1"))))
                Wczytaj(F, Stary)
                ' Okres 2026.05 gives 1 May. Column 12 holds 0,00 and is left out. Nowak Anna's
                ' line gives no row at all, although its column 12 holds 1.
                Assert.Equal({"Kowalski Jan|2026-05-01|7|1900,11"},
                             F.dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("pracownik"), r("wyplacaj od"), r("dodatek"), r("wartość 1"))))
                ' A line with an unreadable amount is reported in the status label as "Błąd! => "
                ' followed by the whole line.
                Assert.StartsWith("Błąd! => ", F.Label_Ostatnio.Text)
                Assert.EndsWith("Nowak Anna;2026.05;abc;1", F.Label_Ostatnio.Text)
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Two drivers share one March period: Kowalski has component 7 and diets for D and A, and
    ''' Nowak has component 12 and a diet for D.
    ''' </summary>
    Private Shared Function Plik_Diet() As String
        Return Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "100.50"}, {"D", "200.00", "A", "50.25"})),
                       Kierowca_4T("2", "Anna", "Nowak", "N002", Placa_4T("2026-03-01", "2026-03-31", {"12", "30"}, {"D", "80.00"})))
    End Function

    ''' <summary>
    ''' In attribute mode pay components and per-diem settlements both become rows, in the file's
    ''' order per driver. Each diet row takes the DietaWirtualna attribute.
    ''' </summary>
    <Fact>
    Public Sub Atrybuty_4Trans_ze_skladnikow_i_diet_odszukane_w_klasach_atrybutow()
        Nowy_Test()
        Dim P = Plik_Diet()
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Atrybuty.Checked = True
                Wczytaj(F, P)
                Assert.Equal({"Kowalski Jan", "Kowalski Jan", "Kowalski Jan", "Nowak Anna", "Nowak Anna"}, Kolumna(F, "pracownik"))
                ' Component 12 has no attribute mapping; the row stays with an error text instead
                ' of being dropped.
                Assert.Equal({"7", "DietaWirtualna", "DietaWirtualna", "błąd odszukania mapowania atrybutu płacowego " & vbNewLine & "[12]", "DietaWirtualna"}, Kolumna(F, "atrybut"))
                Assert.Equal({"Dodatek płacowy: 7", "DietaWirtualna - państwo: D", "DietaWirtualna - państwo: A", "Dodatek płacowy: 12", "DietaWirtualna - państwo: D"}, Kolumna(F, "opis"))
                ' 100.50 becomes 100,5: the trailing zero goes along with the point-to-comma
                ' change.
                Assert.Equal({"100,5", "200", "50,25", "30", "80"}, Kolumna(F, "wartość"))
                Assert.Equal({"2026-03-31"}, Kolumna(F, "wyplacaj do").Distinct)
                ' The missing attribute mapping for 12 gives one message for the whole file.
                Assert.Single(Komunikaty)
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Diet mode reads only the per-diem settlements. A country symbol missing from the country
    ''' list is asked for once, and the answer is appended to the list.
    ''' </summary>
    <Fact>
    Public Sub Diety_4Trans_z_krajami_z_ustawien_a_nieznany_symbol_dopisany_po_pytaniu()
        Nowy_Test()
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "100.50"}, {"D", "200.00", "A", "50.25", "XX", "10", "XX", "5"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Diety.Checked = True
                Dim Pytanie As String = ""
                ' This answer is used once, so the second XX settlement must be resolved from the
                ' list the first answer extended.
                Odpowiedz_Na(Of JK_Form_Wprowadz)(Sub(o)
                                                      Pytanie = o.Label.Text
                                                      o.TextBox.Text = "Iksland"
                                                      o.DialogResult = DialogResult.OK
                                                  End Sub)
                Wczytaj(F, P)
                Assert.EndsWith("dla symbolu kraju: XX", Pytanie)
                ' Both XX rows get IKSLAND although the dialog was answered only once; country
                ' names are upper-cased.
                Assert.Equal({"NIEMCY", "AUSTRIA", "IKSLAND", "IKSLAND"}, Kolumna(F, "kraj"))
                ' Component 7's 100.50 is absent: diet mode takes no pay components.
                Assert.Equal({"200", "50,25", "10", "5"}, Kolumna(F, "wartość"))
                ' The new pair is appended to the stored list as "#XX;Iksland".
                Assert.EndsWith("#SLO;Słowenia#XX;Iksland", JK_Rejestry.Rejestr_Odczytaj("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", False))
                ' A list ending with its separator, as in the setting's own example.
                JK_Rejestry.Rejestr_Zapisz("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", "D;Niemcy#A;Austria#", False)
                ' No components, only the two diets that the shortened list still covers.
                Wczytaj(F, Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {}, {"D", "200.00", "A", "50.25"}))))
                Assert.Equal({"NIEMCY", "AUSTRIA"}, Kolumna(F, "kraj"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Zero rows in attribute mode are governed by the attribute setting only; the component
    ''' setting has no effect there.
    ''' </summary>
    <Fact>
    Public Sub Zerowe_atrybuty_4Trans_wedlug_ustawienia_atrybutow_a_nie_skladnikow()
        Nowy_Test()
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "0"}, {"D", "0.00"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Atrybuty.Checked = True
                JK_Rejestry.Rejestr_Zapisz("Importuj zerowe składniki płacowe (4T) <Tak/Nie>", "Tak", False)
                Wczytaj(F, P)
                ' With only the component setting on, neither the zero component nor the zero diet
                ' comes in.
                Assert.Empty(F.dt.Rows)
                JK_Rejestry.Rejestr_Zapisz("Importuj zerowe składniki płacowe (4T) <Tak/Nie>", "Nie", False)
                JK_Rejestry.Rejestr_Zapisz("Importuj zerowe atrybuty płacowe (4T) <Tak/Nie>", "Tak", False)
                Wczytaj(F, P)
                Assert.Equal({"7", "DietaWirtualna"}, Kolumna(F, "atrybut"))
                ' With the attribute setting on, both zero rows come in, with value 0.
                Assert.Equal({"0", "0"}, Kolumna(F, "wartość"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Each header column after Nazwisko and Okres is an attribute, filled from the same column in
    ''' each driver's line.
    ''' </summary>
    <Fact>
    Public Sub Atrybuty_SuperTacho_z_naglowka_pliku()
        Nowy_Test()
        ' Okres appears both as "03.2026" and as "2026.04"; Kowalski's 0 in column 7 is a zero
        ' value.
        Dim P = Plik_ST("Nazwisko;Okres;Wartość diet;7", "Kowalski Jan;03.2026;123,45;0", "Nowak Anna;2026.04;10;2")
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_SuperTacho.Checked = True
                F.RB_Atrybuty.Checked = True
                Wczytaj(F, P)
                ' Each Okres becomes that month's first and last day. Kowalski's zero in column 7
                ' gives no row, so there are three rows.
                Assert.Equal({"Kowalski Jan|2026-03-01|2026-03-31|Wartość diet|123,45", "Nowak Anna|2026-04-01|2026-04-30|Wartość diet|10", "Nowak Anna|2026-04-01|2026-04-30|7|2"},
                             F.dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("pracownik"), r("wyplacaj od"), r("wyplacaj do"), r("atrybut"), r("wartość"))))
                F.RB_Diety.Checked = True
                Wczytaj(F, P)
                Assert.Equal({"123,45", "10"}, Kolumna(F, "wartość"))
                ' In diet mode only the "Wartość diet" column is taken, and SuperTacho gives no
                ' country.
                Assert.Equal({"", ""}, Kolumna(F, "kraj"))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' An unreadable file gives a message and an empty grid in both attribute and time modes.
    ''' </summary>
    <Fact>
    Public Sub Bledny_XML_i_nieczytelne_dane_daja_komunikat_i_pusta_siatke()
        Nowy_Test()
        Dim Zly = Plik("<TRozLista><TRozKierowca>", "xml")
        ' The id "x" makes the otherwise well-formed file fail while its data is read, rather than
        ' while the XML is parsed.
        Dim Nieczytelny = Plik_4T(Kierowca_4T("x", "Jan", "Kowalski", "K001", Placa_4T("2026-03-01", "2026-03-31", {"7", "1"}, {"D", "2"})))
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_Atrybuty.Checked = True
                Wczytaj(F, Zly)
                Assert.Empty(F.dt.Rows)
                Wczytaj(F, Nieczytelny)
                Assert.Empty(F.dt.Rows)
                F.RadioButton_Czas.Checked = True
                Wczytaj(F, Zly)
                ' Three loads give three messages in order: structure, decoding, then structure
                ' again in time mode.
                Assert.Equal(3, Komunikaty.Count)
                Assert.StartsWith("Błąd struktury XML | Błąd struktury XML ", Komunikaty(0))
                Assert.StartsWith("Błąd dekodowania danych pliku XML | ", Komunikaty(1))
                Assert.StartsWith("Błąd struktury XML | Błąd struktury XML ", Komunikaty(2))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Mappings saved in the mapping window are applied instead of the dictionary, and each one is
    ''' applied once, not in a chain.
    ''' </summary>
    <Fact>
    Public Sub Mapowanie_zapisane_w_oknie_mapowan_ma_pierwszenstwo_przed_slownikiem()
        Nowy_Test()
        ' The zone setting lists cp_nowa so that the file gives two zones to map.
        JK_Rejestry.Rejestr_Zapisz("Strefy czasu pracy (4T) (rozdzielone średnikiem)", "cp_jazda;cp_nowa", False)
        Dim P = Plik_4T(Kierowca_4T("1", "Jan", "Kowalski", "K001", Dzien_4T("2026-03-02", "P", "06:00", "16:00", "cp_jazda", "120", "cp_nowa", "30")))
        Run(Sub()
                Dim F = Otworz_Form1()
                Wczytaj(F, P)
                Assert.Equal({"CP_JAZDA", Brak_Strefy & vbNewLine & " [CP_NOWA]"}, Kolumna(F, "strefa"))
                Odpowiedz_Na(Of JK_Form_Mapowanie_slim)(Sub(m)
                                                            ' The mapping window lists the upper-case zones the
                                                            ' grid read.
                                                            Assert.Equal({"CP_JAZDA", "CP_NOWA"}, m.Wartosci_Gora)
                                                            m.Przypisz("CP_NOWA", "CP_JAZDA")
                                                            m.Przypisz("CP_JAZDA", "CP_P15")
                                                            m.Button_Zapisz.PerformClick()
                                                        End Sub)
                F.Button_Mapowania.PerformClick()
                Assert.EndsWith("| Po zmianie mapowań wczytaj ponownie plik!", Komunikaty.Single)
                Wczytaj(F, P)
                ' The jazda row becomes CP_P15 and the nowa row becomes CP_JAZDA; CP_NOWA's result
                ' is not mapped a second time to CP_P15.
                Assert.Equal({"CP_P15", "CP_JAZDA"}, Kolumna(F, "strefa"))
                F.Close()
            End Sub)
        ' The saved mapping row records the running program's assembly name, the zone mapping
        ' symbol and the company acronym DEMO.
        Assert.Equal(Reflection.Assembly.GetEntryAssembly().GetName().Name & "|KiP_StrefyPracy|DEMO", String.Join("|", Baza("SELECT JK_Mapowania_Aplikacja, JK_Mapowania_Symbol, JK_Mapowania_Akronim_Bazy FROM JK_Mapowania").Rows(0).ItemArray))
    End Sub

End Class
