' Builds a preview of records read from an external file, for the data kind picked with radio
' buttons: work time, absences, pay attributes, per-diem allowances or, by default, pay additions.
' Each kind resets the shared DataTable dt and the grid, adds its own columns, runs the import
' routine for the checked format button, and then walks the collection that routine leaves in a
' form field. Source codes are translated first through JK_Mapowania rows for that format, this
' application and the selected company, and otherwise by matching a CDN dictionary table on a
' field chosen by a registry setting. Codes that stay unmatched get an error text that includes
' the raw code. Per-diem rows instead map country symbols through a registry list that the user
' can extend in a dialog, and dt is finally bound to DGV_Dane.
Imports System.Data.SqlClient
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Rejestry

Partial Public Class Form1
    Inherits Form_Pusta

#Region "import"

    ''' <summary>
    ''' Rebuilds the preview from scratch on every call, so nothing from a previous import survives
    ''' in dt or in the grid columns.
    ''' </summary>
    Private Sub Importuj_Dane()

        ' Columns are cleared and the source detached before dt is replaced, so the grid
        ' regenerates its columns from the new table and keeps none from the previous kind.
        DGV_Dane.AutoGenerateColumns = True
        DGV_Dane.Columns.Clear()
        DGV_Dane.DataSource = Nothing
        dt = New DataTable
        ' Lp and pracownik are shared by every kind. All columns are strings, so the Integer
        ' position and the formatted dates are stored as text.
        dt.Columns.Add("Lp", Type.GetType("System.String"))
        dt.Columns.Add("pracownik", Type.GetType("System.String"))
        ' This running number fills Lp. The attribute, per-diem and addition branches set it to
        ' zero again before their loops.
        Dim Nr_Pozycji As Integer = 0
        Try
            ' Only the first checked kind in this chain runs. If none of the named kinds is
            ' checked, the final Else imports pay additions.
            If RadioButton_Czas.Checked Then

                'jesteśmy w czasie pracy
                'tworzymy strukturę pDniPracy
                pDniPracy = New JK_Struktury.DniPracy_Class

                dt.Columns.Add("data", Type.GetType("System.String"))
                dt.Columns.Add("od", Type.GetType("System.String"))
                dt.Columns.Add("do", Type.GetType("System.String"))
                dt.Columns.Add("strefa", Type.GetType("System.String"))
                dt.Columns.Add("typ dnia", Type.GetType("System.String"))

                ' Filtr stays empty when neither RB_4Trans nor RB_SuperTacho is checked, and it is
                ' passed unchanged to the mapping query.
                Dim Filtr As String = ""

                If RB_4Trans.Checked Then

                    ' pDniPracy is created empty just before this call and read after it, so the
                    ' loop sees only what the import routine leaves in it.
                    import_4Trans_czasPracy()
                    ' Mapping rows are matched on format, this assembly's name and the company
                    ' key. The key is the TSCB_Wielofirmowosc text up to its first ';', with
                    ' quotes doubled for the SQL literal, so "FIRMA1;opis" gives 'FIRMA1'.
                    Filtr = " JK_Mapowania.JK_Mapowania_Format = '4Trans' and  " & _
                        " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                        " JK_Mapowania_Symbol = 'KiP_StrefyPracy' and " & _
                        "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "
                ElseIf RB_SuperTacho.Checked Then

                    import_SuperTacho_czasPracy()
                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'SuperTacho' and  " & _
                        " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                        " JK_Mapowania_Symbol = 'KiP_StrefyPracy' and " & _
                        "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                End If

                'sprawdzamy w bazie danych
                Dim ds As New Dictionary(Of String, String)
                ' Builds the mapping dictionary: the left value, trimmed and upper-cased, is the
                ' key and the right value is the target. Two left values that differ only in case
                ' or spaces make Add throw outside the per-row Try, so the outer Catch ends the
                ' import.
                For Each row As DataRow In Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", _
                                        "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _
                                        Filtr, "", True).Rows
                    ds.Add(row("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row("JK_Mapowania_WartoscPrawa"))
                Next

                ' Any registry value other than 'Akronim', compared after trimming and
                ' upper-casing, makes the fallback lookup use DST_Nazwa. This includes an empty
                ' value.
                Dim Pole_Slownika As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj strefy w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "DST_Akronim", "DST_Nazwa")
                ' Only zone definitions with DST_Nieaktywny = 0 can be matched by the fallback
                ' lookup.
                Dim tblStrefyPracy = Tabela_Select(" DST_Akronim, DST_Nazwa ", "CDN.DefinicjeStref", " DST_Nieaktywny = 0 ", Pole_Slownika)

                ' Each day has its own Try, so a failing day only sets the status label and the
                ' loop goes on. A row that day already added stays in dt.
                For Each DzienPracy In pDniPracy.DniPracy
                    Try
                        Nr_Pozycji += 1

                        ' The new row is appended and then always addressed as the last row by
                        ' index.
                        dt.Rows.Add()

                        dt.Rows(dt.Rows.Count - 1)("Lp") = Nr_Pozycji
                        ' With RB_Akronim the identifier is shown. Otherwise surname and first
                        ' name are joined and trimmed as a whole, so an empty first name leaves no
                        ' trailing space.
                        If RB_Akronim.Checked Then
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = DzienPracy.Prac_Identyfikator.Trim
                        Else
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = (DzienPracy.Prac_Nazwisko.Trim & " " & DzienPracy.Prac_Imie).Trim
                        End If
                        dt.Rows(dt.Rows.Count - 1)("data") = Format(DzienPracy.Data, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("od") = DzienPracy.GodzinaOd
                        dt.Rows(dt.Rows.Count - 1)("do") = DzienPracy.GodzinaDo

                        'w tym miejscu zamieniamy strefę pracy na akronim/nazwę z CDN-a DefinicjeStref (wczytane do tabeli tblStrefyPracy)
                        Dim Element_Strefy As String = "błąd odszukania strefy pracy"

                        ' The mapping table is checked before the CDN dictionary. For example, a
                        ' zone ' X1 ' is looked up as 'X1' among the mapping keys. If it is
                        ' absent, the dictionary is filtered on Pole_Slownika = 'X1', trimmed but
                        ' not upper-cased, with quotes doubled.
                        If ds.ContainsKey(DzienPracy.StrefaPracy.Trim.ToUpper) Then
                            Element_Strefy = ds.Item(DzienPracy.StrefaPracy.Trim.ToUpper)
                        Else
                            Dim Wiersze() As Data.DataRow = tblStrefyPracy.Select(Pole_Slownika & " = '" & DzienPracy.StrefaPracy.Trim.Replace("'", "''") & "' ")
                            If Wiersze.Length > 0 Then
                                ' If several dictionary rows match, the first one is used.
                                Element_Strefy = Wiersze(0).Item(Pole_Slownika)
                            Else
                                ' An unmatched zone keeps the error text with the raw code in
                                ' brackets on a new line, so the user can see which code needs a
                                ' mapping.
                                Element_Strefy = Element_Strefy & vbNewLine & " [" & DzienPracy.StrefaPracy.Trim & "]"
                            End If
                        End If

                        dt.Rows(dt.Rows.Count - 1)("strefa") = Element_Strefy
                        ' A worked day shows P and a Saturday shows S. A day off shows its
                        ' overtime-pickup text when there is one, and W otherwise. Any other day
                        ' type leaves 'typ dnia' empty.
                        If DzienPracy.Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Przepracowany Then
                            dt.Rows(dt.Rows.Count - 1)("typ dnia") = "P"

                        ElseIf DzienPracy.Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Wolny Then

                            If DzienPracy.OdbiorNadgodzin.Trim <> "" Then
                                dt.Rows(dt.Rows.Count - 1)("typ dnia") = DzienPracy.OdbiorNadgodzin.Trim
                            Else
                                dt.Rows(dt.Rows.Count - 1)("typ dnia") = "W"
                            End If

                        ElseIf DzienPracy.Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Sobota Then
                            dt.Rows(dt.Rows.Count - 1)("typ dnia") = "S"
                        End If
                    Catch ex As Exception
                        ' The label is overwritten on each failure, so it reports that some day
                        ' failed but not which one or how many.
                        Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                    End Try

                Next

            ElseIf RadioButton_Stawki.Checked Then

                MsgBox("jeszcze nie zrobione")

            ElseIf RadioButton_Nieobecnosci.Checked Then

                ' Absences follow the work-time pattern, with dates instead of hours and
                ' CDN.TypNieobec as the fallback dictionary.
                pNieObecnosci = New JK_Struktury.NieObecnosci_Class

                ' The label names the file in OpenFileDialog1 before the import runs, so it is set
                ' even if the import later fails.
                Label_Ostatnio.Text = "nieobecności z pliku : " & OpenFileDialog1.FileName

                'jesteśmy w nieobecnościach
                dt.Columns.Add("od", Type.GetType("System.String"))
                dt.Columns.Add("do", Type.GetType("System.String"))
                dt.Columns.Add("nieobecność", Type.GetType("System.String"))

                Dim Filtr As String = ""

                If RB_4Trans.Checked Then
                    import_4Trans_nieobecnosci()

                    'w ten a nie inny sposób, bo nie można użyć nazw aliasów
                    Filtr = " JK_Mapowania.JK_Mapowania_Format = '4Trans' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_Nieobecnosci' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                ElseIf RB_SuperTacho.Checked Then

                    'nie importujemy nieobecności dla SuperTacho
                    MsgBox("nie importujemy nieobecności (ST)!")

                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'SuperTacho' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_Nieobecnosci' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                End If

                'sprawdzamy w bazie danych
                Dim ds As New Dictionary(Of String, String)
                For Each row As DataRow In Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", _
                                        "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _
                                        Filtr, "", True).Rows
                    ds.Add(row("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row("JK_Mapowania_WartoscPrawa"))
                Next

                ' Only active absence types are loaded. The next line picks TNB_Akronim for the
                ' registry value 'Akronim' and TNB_Nazwa for anything else.
                Dim tblNieobecnosci = Tabela_Select("TNB_TnbId, TNB_Akronim, TNB_Nazwa", "CDN.TypNieobec", "TNB_Nieaktywny=0", "TNB_Nazwa")

                Dim Pole_Slownika As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj nieobecności w OPT po <Akronim/Nazwa>", False).ToString.Trim.ToUpper = "Akronim".ToUpper, "TNB_Akronim", "TNB_Nazwa")

                For Each NieObecnosc In pNieObecnosci.NieObecnosci
                    Try

                        Nr_Pozycji += 1

                        dt.Rows.Add()

                        dt.Rows(dt.Rows.Count - 1)("Lp") = Nr_Pozycji

                        If RB_Akronim.Checked Then
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = NieObecnosc.Prac_Identyfikator.Trim
                        Else
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = (NieObecnosc.Prac_Nazwisko.Trim & " " & NieObecnosc.Prac_Imie).Trim
                        End If
                        dt.Rows(dt.Rows.Count - 1)("od") = Format(NieObecnosc.DataOd, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("do") = Format(NieObecnosc.DataDo, "yyyy-MM-dd")

                        'sprawdzamy czy dla tej nieobecności mamy mapowanie
                        Dim Element_Nieobecnosci As String = "błąd odszukania nieobecności"

                        ' This is the same two-step lookup: mapping keys are compared trimmed and
                        ' upper-cased, and the dictionary filter uses the trimmed original text.
                        If ds.ContainsKey(NieObecnosc.Rodzaj_NieObecnosc.Trim.ToUpper) Then
                            Element_Nieobecnosci = ds.Item(NieObecnosc.Rodzaj_NieObecnosc.Trim.ToUpper)
                        Else
                            Dim Wiersze() As Data.DataRow = tblNieobecnosci.Select(Pole_Slownika & " = '" & NieObecnosc.Rodzaj_NieObecnosc.Trim.Replace("'", "''") & "' ")
                            If Wiersze.Length > 0 Then
                                Element_Nieobecnosci = Wiersze(0).Item(Pole_Slownika)
                            Else
                                Element_Nieobecnosci = Element_Nieobecnosci & vbNewLine & " [" & NieObecnosc.Rodzaj_NieObecnosc.Trim & "]"
                            End If
                        End If

                        dt.Rows(dt.Rows.Count - 1)("nieobecność") = Element_Nieobecnosci
                    Catch ex As FileIO.MalformedLineException
                        Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                    End Try
                Next

            ElseIf RadioButton_Zestawienia.Checked Then

                MsgBox("jeszcze nie zrobione")

            ElseIf RB_Atrybuty.Checked Then

                pDodatkiPlacowe = New JK_Struktury.DodatkiPlacowe_Class
                Label_Ostatnio.Text = "dodatki płacowe z pliku : " & OpenFileDialog1.FileName

                dt.Columns.Add("wyplacaj od", Type.GetType("System.String"))
                dt.Columns.Add("wyplacaj do", Type.GetType("System.String"))
                dt.Columns.Add("atrybut", Type.GetType("System.String"))
                dt.Columns.Add("opis", Type.GetType("System.String"))
                dt.Columns.Add("wartość", Type.GetType("System.String"))

                ' Wypytano limits the missing-mapping notice. It is set True for TSR and
                ' SuperTacho below, so the notice can appear only with RB_4Trans, and at most once
                ' per import.
                Dim Wypytano As Boolean = False

                Dim Filtr As String = ""

                If RB_4Trans.Checked Then
                    import_4Trans_atrybuty()

                    Filtr = " JK_Mapowania.JK_Mapowania_Format = '4Trans' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_AtrybutyPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                ElseIf RB_TSR.Checked Then
                    Wypytano = True
                    import_TSR_atrybuty()

                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'TSR' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_AtrybutyPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                ElseIf RB_SuperTacho.Checked Then
                    Wypytano = True
                    import_SuperTacho_atrybuty()

                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'SuperTacho' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_AtrybutyPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                End If

                Dim ds As New Dictionary(Of String, String)
                'sprawdzamy w bazie danych
                For Each row As DataRow In Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", _
                                        "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _
                                        Filtr, "", True).Rows
                    ds.Add(row("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row("JK_Mapowania_WartoscPrawa"))
                Next

                '[Atk_Nazwa],[Atk_Opis]
                Dim Pole_Slownika As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj atrybuty w OPT po <Nazwa/Opis>", False).ToString.Trim.ToUpper = "Nazwa".ToUpper, "ATK_Nazwa", "ATK_Opis")
                ' All attribute classes are loaded without a filter, whatever their state.
                Dim tblAtrybuty = Tabela_Select("Atk_AtkId, Atk_Nazwa, Atk_Opis", "CDN.OAtrybutyKlasy", "", "")

                ' One Try wraps the whole loop, so the first failing attribute stops the rest and
                ' shows its message. Rows added so far stay in dt.
                Try

                    Nr_Pozycji = 0

                    ' The rows come from pAtrybutyPlacowe as it stands after the import call
                    ' above.
                    For Each Atrybut In pAtrybutyPlacowe.AtrybutyPlacowe
                        Nr_Pozycji += 1

                        dt.Rows.Add()

                        dt.Rows(dt.Rows.Count - 1)("Lp") = Nr_Pozycji

                        If RB_Akronim.Checked Then
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = Atrybut.Prac_Identyfikator.Trim
                        Else
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = (Atrybut.Prac_Nazwisko.Trim & " " & Atrybut.Prac_Imie).Trim
                        End If
                        dt.Rows(dt.Rows.Count - 1)("wyplacaj od") = Format(Atrybut.Wyplacaj_DataOd, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("wyplacaj do") = Format(Atrybut.Wyplacaj_DataDo, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("opis") = Atrybut.Atrybut_Opis
                        dt.Rows(dt.Rows.Count - 1)("wartość") = Atrybut.Wartosc

                        'w tym miejscu zamieniamy nazwę atrybutu na akronim/nazwę z CDN-a (wczytane do tabeli tblAtrybuty)
                        Dim Element_Atrybut As String = "błąd odszukania atrybutu płacowego"

                        If ds.ContainsKey(Atrybut.Atrybut_Nazwa.Trim.ToUpper) Then
                            Element_Atrybut = ds.Item(Atrybut.Atrybut_Nazwa.Trim.ToUpper)
                        Else
                            ' Unlike the zone and absence lookups, this dictionary filter compares
                            ' the upper-cased attribute name.
                            Dim Wiersze() As Data.DataRow = tblAtrybuty.Select(Pole_Slownika & " = '" & Atrybut.Atrybut_Nazwa.Trim.ToUpper.Replace("'", "''") & "'")

                            If Wiersze.Count > 0 Then
                                Element_Atrybut = Wiersze(0).Item(Pole_Slownika)
                            Else
                                Element_Atrybut = "błąd odszukania mapowania atrybutu płacowego " & vbNewLine & "[" & Atrybut.Atrybut_Nazwa.Trim & "]"

                                If Not Wypytano Then
                                    ' Shown only on the first unmatched attribute. Setting
                                    ' Wypytano stops the notice from repeating for later rows.
                                    JK_Komunikat(_Tlo.Informacja, _Ikona.Uwaga, "", Kom, "", _Button_Ikona.Okej, "", , True, , , 500)
                                    Wypytano = True

                                End If

                            End If
                        End If
                        dt.Rows(dt.Rows.Count - 1)("atrybut") = Element_Atrybut

                    Next

                    ' The save and mapping buttons are enabled only when the loop finishes without
                    ' an exception, and both take the same state.
                    Button_Zapisz.Enabled = True
                    Button_Mapowania.Enabled = Button_Zapisz.Enabled

                Catch ex As Exception
                    JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Błąd", ex.Message)
                End Try

            ElseIf RB_Diety.Checked Then

                pDodatkiPlacowe = New JK_Struktury.DodatkiPlacowe_Class
                Label_Ostatnio.Text = "diety kierowców z pliku : " & OpenFileDialog1.FileName

                dt.Columns.Add("wyplacaj od", Type.GetType("System.String"))
                dt.Columns.Add("wyplacaj do", Type.GetType("System.String"))
                dt.Columns.Add("kraj", Type.GetType("System.String"))
                ' The nazwa column exists only for TSR, so each write to it below is guarded by
                ' the same check.
                If RB_TSR.Checked Then
                    dt.Columns.Add("nazwa", Type.GetType("System.String"))
                End If
                dt.Columns.Add("wartość", Type.GetType("System.String"))

                Dim Wypytano As Boolean = False

                ' No mapping query runs here, because per-diem rows are not translated through
                ' JK_Mapowania.
                If RB_4Trans.Checked Then
                    import_4Trans_atrybuty()
                ElseIf RB_TSR.Checked Then
                    Wypytano = True
                    import_TSR_atrybuty()
                ElseIf RB_SuperTacho.Checked Then
                    Wypytano = True
                    import_SuperTacho_atrybuty()
                End If

                Try
                    ' Format: "SYMBOL;Country" entries joined by '#', e.g.
                    ' "CH;Szwajcaria#A;Austria". Empty entries (an empty list, a trailing '#')
                    ' are skipped. Each other entry must contain ';'. An entry without it, or a
                    ' repeated symbol, throws before any row is added, and the error is shown
                    ' by the Catch below.
                    Dim Rejestr As String = Rejestr_Odczytaj("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", False).ToString

                    Dim diety As New Dictionary(Of String, String)
                    For Each Kraj In Rejestr.Split({"#"c}, StringSplitOptions.RemoveEmptyEntries)
                        ' Keys and values are trimmed and upper-cased, and only the parts before
                        ' the first and second ';' are used. For example, 'CH;Szwajcaria;x' stores
                        ' CH with the value SZWAJCARIA.
                        diety.Add(Kraj.Split(";")(0).Trim.ToUpper, Kraj.Split(";")(1).Trim.ToUpper)
                    Next

                    Nr_Pozycji = 0

                    For Each Atrybut In pAtrybutyPlacowe.AtrybutyPlacowe

                        ' Each format has its own attribute name for per-diem values. Attributes
                        ' with other names add no row and do not advance Lp.
                        If ((Atrybut.Atrybut_Nazwa = "DietaWirtualna") And RB_4Trans.Checked) Or ((Atrybut.Atrybut_Nazwa = "Wartość diet") And RB_SuperTacho.Checked) Or ((Atrybut.Atrybut_Nazwa = "Wartość do wyliczenia ulgi ZUS") And RB_TSR.Checked) Then

                            Nr_Pozycji += 1

                            dt.Rows.Add()
                            dt.Rows(dt.Rows.Count - 1)("Lp") = Nr_Pozycji
                            If RB_Akronim.Checked Then
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = Atrybut.Prac_Identyfikator.Trim
                            Else
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = (Atrybut.Prac_Nazwisko.Trim & " " & Atrybut.Prac_Imie).Trim
                            End If
                            dt.Rows(dt.Rows.Count - 1)("wyplacaj od") = Format(Atrybut.Wyplacaj_DataOd, "yyyy-MM-dd")
                            ' When the start is after the end, the end becomes the last day of the
                            ' start's month: the start is cut to the 1st, one month is added and
                            ' one day is taken off. A start on the 15th of a 30-day month with an
                            ' earlier end gives the 30th. IIf evaluates both branches, so the
                            ' adjusted date is always computed.
                            dt.Rows(dt.Rows.Count - 1)("wyplacaj do") = Format(IIf(Atrybut.Wyplacaj_DataOd > Atrybut.Wyplacaj_DataDo, CDate(Format(Atrybut.Wyplacaj_DataOd, "yyyy-MM-01")).AddMonths(1).AddDays(-1), Atrybut.Wyplacaj_DataDo), "yyyy-MM-dd")
                            If RB_TSR.Checked Then
                                dt.Rows(dt.Rows.Count - 1)("nazwa") = Atrybut.Atrybut_Nazwa
                            End If
                            If RB_4Trans.Checked Then

                                ' The symbol is the description with the fixed prefix removed, and
                                ' '& ""' turns Nothing into an empty string. It is neither trimmed
                                ' nor upper-cased, while registry keys are both, so only an
                                ' upper-case symbol without spaces matches; any other triggers the
                                ' dialog.
                                If Not diety.ContainsKey((Atrybut.Atrybut_Opis & "").Replace("DietaWirtualna - państwo: ", "")) Then
                                    Dim Okno = New JK_Form_Wprowadz
                                    Okno.StartPosition = FormStartPosition.CenterParent
                                    Okno.TopMost = True
                                    Okno.Label.Text = "Podaj nazwę kraju (np. Austria => A ; Niemcy => D)" & vbNewLine & _
                                        "dla symbolu kraju: " & (Atrybut.Atrybut_Opis & "").Replace("DietaWirtualna - państwo: ", "")
                                    ' The dialog is widened to fit the prompt label and made
                                    ' slightly taller before it is shown.
                                    Okno.Width = Okno.Label.Width + 50
                                    Okno.Height = Okno.Height + 25
                                    Okno.Invalidate(True)
                                    Okno.Refresh()

                                    If Okno.ShowDialog(Me) = DialogResult.OK Then
                                        ' The new pair is appended to the registry text, with '#'
                                        ' only when the text is not empty, then saved and read
                                        ' back. The dictionary also gets the pair, so later rows
                                        ' with the same symbol do not ask again.
                                        Rejestr = Rejestr & IIf(Rejestr.Trim = "", "", "#") & (Atrybut.Atrybut_Opis & "").Replace("DietaWirtualna - państwo: ", "") & ";" & Okno.TextBox.Text.Trim
                                        JK_Rejestry.Rejestr_Zapisz("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", Rejestr, False)
                                        Rejestr = Rejestr_Odczytaj("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", False).ToString
                                        diety.Add((Atrybut.Atrybut_Opis & "").Replace("DietaWirtualna - państwo: ", ""), Okno.TextBox.Text.Trim.ToUpper)
                                    Else
                                        'nie podano kraju dla symbolu, przerywamy wczytywanie
                                        JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "", "||Nie podano nazwy kraju, przerywam wczytanie danych!")
                                        ' Cancelling stops the loop without an exception, so the
                                        ' buttons below are still enabled.
                                        Exit For
                                    End If
                                End If

                                ' The value stored is the country name in upper case.
                                dt.Rows(dt.Rows.Count - 1)("kraj") = diety.Item((Atrybut.Atrybut_Opis & "").Replace("DietaWirtualna - państwo: ", ""))
                            Else
                                ' Formats other than RB_4Trans leave kraj empty.
                                dt.Rows(dt.Rows.Count - 1)("kraj") = ""
                            End If

                            dt.Rows(dt.Rows.Count - 1)("wartość") = Atrybut.Wartosc

                        End If

                    Next

                    Button_Zapisz.Enabled = True
                    Button_Mapowania.Enabled = Button_Zapisz.Enabled

                Catch ex As Exception
                    ' Errors raised in this branch are shown here and leave both buttons
                    ' unchanged. These include a registry entry without ';' and a repeated symbol.
                    JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Błąd", ex.Message)
                End Try
                oo()
            Else

                ' Pay additions are the fallback when no other kind is checked.
                pDodatkiPlacowe = New JK_Struktury.DodatkiPlacowe_Class
                Label_Ostatnio.Text = "dodatki płacowe z pliku : " & OpenFileDialog1.FileName

                'jesteśmy w dodatkach płacowych
                dt.Columns.Add("wyplacaj od", Type.GetType("System.String"))
                dt.Columns.Add("wyplacaj do", Type.GetType("System.String"))
                dt.Columns.Add("dodatek", Type.GetType("System.String"))
                dt.Columns.Add("nazwa", Type.GetType("System.String"))
                dt.Columns.Add("wypłacaj na liście", Type.GetType("System.String"))
                dt.Columns.Add("wartość 1", Type.GetType("System.String"))
                dt.Columns.Add("wartość 2", Type.GetType("System.String"))
                ' As in the attribute branch, Wypytano is set True for TSR and SuperTacho, so only
                ' RB_4Trans can raise the notice.
                Dim Wypytano As Boolean = False

                Dim Filtr As String = ""
                If RB_4Trans.Checked Then
                    import_4Trans_dodatki()

                    Filtr = " JK_Mapowania.JK_Mapowania_Format = '4Trans' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_DodatkiPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                ElseIf RB_TSR.Checked Then
                    Wypytano = True
                    import_TSR_dodatki()
                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'TSR' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_DodatkiPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                ElseIf RB_SuperTacho.Checked Then
                    Wypytano = True
                    import_SuperTacho_dodatki()
                    Filtr = " JK_Mapowania.JK_Mapowania_Format = 'SuperTacho' and  " & _
                            " JK_Mapowania.JK_Mapowania_Aplikacja = '" & My.Application.Info.AssemblyName & "' and  " & _
                            " JK_Mapowania_Symbol = 'KiP_DodatkiPlacowe' and " & _
                            "JK_Mapowania_Akronim_Bazy = '" & TSCB_Wielofirmowosc.Text.Split(";")(0).Replace("'", "''") & "' "

                End If

                'sprawdzamy w bazie danych
                Dim ds As New Dictionary(Of String, String)
                For Each row As DataRow In Tabela_Select("JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa", _
                                        "JK_Mapowania INNER JOIN JK_Mapowania_Elem ON JK_Mapowania.JK_Mapowania_ID = JK_Mapowania_Elem.JK_MapowaniaID", _
                                        Filtr, "", True).Rows
                    ds.Add(row("JK_Mapowania_WartoscLewa").ToString.Trim.ToUpper, row("JK_Mapowania_WartoscPrawa"))
                Next

                ' The registry value 'Skrót' selects TWP_Skrot and anything else selects
                ' TWP_Nazwa. All payment types are loaded without a filter.
                Dim Pole_Slownika As String = IIf(JK_Rejestry.Rejestr_Odczytaj("Odszukuj dodatki w OPT po <Skrót/Nazwa>", False).ToString.Trim.ToUpper = "Skrót".ToUpper, "TWP_Skrot", "TWP_Nazwa")
                Dim tblDodatki = Tabela_Select("TWP_TwpId, TWP_Skrot, TWP_Nazwa", "CDN.TypWyplata", "", "")

                Try

                    Nr_Pozycji = 0

                    For Each dp In pDodatkiPlacowe.DodatkiPlacowe
                        Nr_Pozycji += 1

                        dt.Rows.Add()

                        dt.Rows(dt.Rows.Count - 1)("Lp") = Nr_Pozycji

                        If RB_Akronim.Checked Then
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = dp.Prac_Identyfikator.Trim
                        Else
                            dt.Rows(dt.Rows.Count - 1)("pracownik") = (dp.Prac_Nazwisko.Trim & " " & dp.Prac_Imie).Trim
                        End If
                        dt.Rows(dt.Rows.Count - 1)("wyplacaj od") = Format(dp.Wyplacaj_DataOd, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("wyplacaj do") = Format(dp.Wyplacaj_DataDo, "yyyy-MM-dd")
                        dt.Rows(dt.Rows.Count - 1)("nazwa") = dp.Dodatek_Nazwa
                        dt.Rows(dt.Rows.Count - 1)("wypłacaj na liście") = dp.Wyplacaj_Na_Liscie
                        dt.Rows(dt.Rows.Count - 1)("wartość 1") = dp.Wartosc_1
                        dt.Rows(dt.Rows.Count - 1)("wartość 2") = dp.Wartosc_2

                        'w tym miejscu zamieniamy nazwę dodatku na akronim/nazwę z CDN-a (wczytane do tabeli tblDodatki)
                        Dim Element_Dodatku As String = "błąd odszukania składnika płacowego"

                        ' The lookup uses the addition's acronym, while its name goes separately
                        ' to nazwa. The dictionary filter uses the acronym upper-cased.
                        If ds.ContainsKey(dp.Dodatek_Akronim.Trim.ToUpper) Then
                            Element_Dodatku = ds.Item(dp.Dodatek_Akronim.Trim.ToUpper)
                        Else
                            Dim Wiersze() As Data.DataRow = tblDodatki.Select(Pole_Slownika & " = '" & dp.Dodatek_Akronim.Trim.ToUpper.Replace("'", "''") & "'")

                            If Wiersze.Count > 0 Then
                                Element_Dodatku = Wiersze(0).Item(Pole_Slownika)
                            Else
                                Element_Dodatku = "błąd odszukania mapowania składnika płacowego " & vbNewLine & "[" & dp.Dodatek_Akronim.Trim & "]"

                                If Not Wypytano Then
                                    ' The notice appears at most once per import, on the first
                                    ' unmatched addition.
                                    JK_Komunikat(_Tlo.Informacja, _Ikona.Uwaga, "", Kom, "", _Button_Ikona.Okej, "", , True, , , 500)
                                    Wypytano = True
                                End If

                            End If

                        End If

                        dt.Rows(dt.Rows.Count - 1)("dodatek") = Element_Dodatku

                    Next

                    ' The buttons are enabled only when every addition was processed without an
                    ' exception.
                    Button_Zapisz.Enabled = True
                    Button_Mapowania.Enabled = Button_Zapisz.Enabled

                Catch ex As Exception
                    JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Błąd", ex.Message)
                End Try

            End If

            ' The grid is hidden while the new view is bound and its columns are generated, then
            ' shown again.
            DGV_Dane.Visible = False
            DGV_Dane.DataSource = dt.DefaultView

            DGV_Dane.Visible = True

        Catch ex As Exception
            ' Errors not handled in a branch end up here. The grid keeps the empty source set at
            ' the start, and the label reports the failure.
            Label_Ostatnio.Text = "nie udało się zaimportować danych!"
        End Try

    End Sub

#End Region

End Class
