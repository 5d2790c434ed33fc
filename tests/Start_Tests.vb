''' <summary>Start, company switch, source and type, payroll list, the program's settings.</summary>
Public Class Start_Tests

    ''' <summary>
    ''' The stored last company is connected at start. The mapping tables are dropped first, so
    ''' their presence afterwards shows they were created at start. Source and import type are
    ''' restored from settings.
    ''' </summary>
    <Fact>
    Public Sub Start_laczy_z_ostatnia_firma_zaklada_tabele_mapowan_i_przywraca_zrodlo_i_typ()
        Nowy_Test()
        JK_Rejestry.Rejestr_Zapisz("Ostatnia firma", "CDN_Firma_Druga", False)
        JK_Rejestry.Rejestr_Zapisz("Źródło danych", "ST", False)
        JK_Rejestry.Rejestr_Zapisz("Typ importu", "Atrybuty", False)
        Baza("DROP TABLE IF EXISTS JK_Mapowania_Elem; DROP TABLE IF EXISTS JK_Mapowania", "CDN_Firma_Druga")
        Run(Sub()
                Dim F = Otworz_Form1()
                ' The company list shows each company as acronym;name.
                Assert.Equal({"DEMO;Firma Demo Sp. z o.o.", "DRUGA;Druga Firma S.A."}, F.TSCB_Wielofirmowosc.Items.Cast(Of Object).Select(Function(i) i.ToString))
                Assert.Equal("DRUGA;Druga Firma S.A.", F.TSCB_Wielofirmowosc.Text)
                Assert.Equal("CDN_Firma_Druga", Module_JK_Tabele.Connection_Baza.Database)
                Assert.Equal("DRUGA", Module_JK_Tabele._Serwer_Baza_Akronim)
                Assert.True(F.RB_SuperTacho.Checked)
                Assert.True(F.RB_Atrybuty.Checked)
                F.Close()
            End Sub)
        Assert.Equal(2, Baza("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE upper(TABLE_NAME) IN ('JK_MAPOWANIA', 'JK_MAPOWANIA_ELEM')", "CDN_Firma_Druga").Rows.Count)
    End Sub

    ''' <summary>
    ''' Selecting another company reconnects to its database, reloads that company's payroll lists
    ''' and stores it as the last company.
    ''' </summary>
    <Fact>
    Public Sub Zmiana_firmy_laczy_z_jej_baza_i_odswieza_listy_plac()
        Nowy_Test()
        JK_Rejestry.Rejestr_Zapisz("Typ importu", "Dodatki", False)
        Run(Sub()
                Dim F = Otworz_Form1()
                Assert.Equal({"", "E", "Z"}, F.ComboBox_Lista.Items.Cast(Of Object).Select(Function(i) i.ToString))
                F.TSCB_Wielofirmowosc.SelectedIndex = 1
                Assert.Equal("CDN_Firma_Druga", Module_JK_Tabele.Connection_Baza.Database)
                Assert.Equal({"", "E2"}, F.ComboBox_Lista.Items.Cast(Of Object).Select(Function(i) i.ToString))
                Assert.Equal("CDN_Firma_Druga", JK_Rejestry.Rejestr_Odczytaj("Ostatnia firma", False))
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' The TSR source switches the type to Dodatki and disables time and absences. Both choices
    ''' survive a reopen, and switching back to 4Trans enables them again.
    ''' </summary>
    <Fact>
    Public Sub Zrodlo_TSR_zostawia_tylko_dodatki_atrybuty_i_diety_i_jest_pamietane()
        Nowy_Test()
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RB_TSR.Checked = True
                Assert.True(F.RadioButton_Dodatki.Checked)
                Assert.False(F.RadioButton_Czas.Enabled)
                Assert.False(F.RadioButton_Nieobecnosci.Enabled)
                Assert.True(F.RB_Atrybuty.Enabled And F.RB_Diety.Enabled And F.ComboBox_Lista.Enabled)
                F.Close()
                F = Otworz_Form1()
                Assert.True(F.RB_TSR.Checked And F.RadioButton_Dodatki.Checked)
                Assert.False(F.RadioButton_Czas.Enabled)
                F.RB_4Trans.Checked = True
                F.RadioButton_Nieobecnosci.Checked = True
                Assert.True(F.RadioButton_Czas.Enabled)
                F.Close()
                F = Otworz_Form1()
                Assert.True(F.RB_4Trans.Checked And F.RadioButton_Nieobecnosci.Checked)
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' With type Dodatki the list box starts on E, the first non-empty list. A chosen list is
    ''' restored on the next start.
    ''' </summary>
    <Fact>
    Public Sub Wybrana_lista_plac_jest_pamietana()
        Nowy_Test()
        Run(Sub()
                Dim F = Otworz_Form1()
                F.RadioButton_Dodatki.Checked = True
                Assert.Equal("E", F.ComboBox_Lista.Text)
                F.ComboBox_Lista.SelectedItem = "Z"
                F.Close()
                F = Otworz_Form1()
                Assert.Equal("Z", F.ComboBox_Lista.Text)
                F.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' The options grid shows one row per additional parameter. Saving hides the options window and
    ''' writes the changed value to the settings.
    ''' </summary>
    <Fact>
    Public Sub Opcje_pokazuja_parametry_programu_i_zapisuja_zmiane()
        Nowy_Test()
        Run(Sub()
                Dim F = Otworz_Form1()
                F.TSB_Opcje.PerformClick()
                Assert.True(F._Form_Opcje.Visible)
                Dim Wiersze = F._Form_Opcje.DGV_Opcje.Rows.Cast(Of DataGridViewRow).ToList
                Assert.Equal(F.MyApp_Par_Dodatkowe.Lista.Count, Wiersze.Count)
                Dim Wiersz = Wiersze.Single(Function(w) w.Cells("Parametr").Value.ToString = "Czy grupować atrybuty <Tak/Nie>")
                Assert.Equal("Tak", Wiersz.Cells("Wartosc").Value)
                Wiersz.Cells("Wartosc").Value = "Nie"
                F._Form_Opcje.Button_Zapisz.PerformClick()
                Assert.False(F._Form_Opcje.Visible)
                F.Close()
            End Sub)
        Assert.Equal("Nie", JK_Rejestry.Rejestr_Odczytaj("Czy grupować atrybuty <Tak/Nie>", False))
    End Sub

End Class
