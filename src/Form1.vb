' Imports payroll data from a chosen source file (4Trans XML, TSR XLS/XLSX or SuperTacho CSV) into
' a grid, then lets the user save it and edit mappings. The constructor registers the extra
' application settings with their defaults and allowed values, then sets up the connection and
' ends the program if the form's Tag is False afterwards. Load restores the stored data source and
' import type into the radio buttons. Picking a file sets the dialog filter by source and runs
' Importuj_Dane. Changing the import type stores the choice and clears the loaded data.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Struktury.DniPracy_Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' True until Load has set the data source buttons, so the CheckedChanged handlers exit early
    ''' and do not write settings or clear data. It is set to False before the import-type buttons
    ''' are restored, so those handlers do run then, rewriting the same stored value and clearing
    ''' the grid.
    ''' </summary>
    Dim _Load As Boolean = True

    Dim pNieObecnosci As JK_Struktury.NieObecnosci_Class = Nothing
    Dim pDniPracy As JK_Struktury.DniPracy_Class = Nothing
    Dim pDodatkiPlacowe As JK_Struktury.DodatkiPlacowe_Class = Nothing
    Dim pAtrybutyPlacowe As JK_Struktury.AtrybutyPlacowe_Class = Nothing

    Dim czy_dodatki_XLS As Boolean = True
    ''' <summary>
    ''' Public, and created together with the form, so it is never Nothing.
    ''' </summary>
    Public dt As New DataTable

    Dim _Importuj_Jako_Aktualizacja As Boolean
    Public Importuj_Bez_Daty_Konca As Boolean
    Dim _Kolumna_Pracownika As String = "akronim"
    Dim _Kolumna_Lista As String = "Lista"
    Dim _Kolumna_Okres As String = "Okres"
    Dim _Kolumna_ListaDodatkow As String = ""
    ''' <summary>
    ''' Set in Load from a stored setting. It is True only when that setting, trimmed and compared
    ''' case-insensitively, equals "Optimy".
    ''' </summary>
    Dim _Pobieraj_Nazwy_Dodatkow_OPT As Boolean = False
    ''' <summary>
    ''' Multi-line text, one line per 4Trans payroll component number with its description,
    ''' separated by vbCrLf.
    ''' </summary>
    Dim Kom As String = "Lista numerów składników płacowych 4Trans" & vbCrLf &
        "używanych do mapowania składników płacowych (4T) w konfiguracji aplikacji" & vbCrLf &
        vbCrLf &
        "7 - stawka miesieczna," & vbCrLf &
        "12 - Dodatki za czas pracy w godz. nocnych," & vbCrLf &
        "13 - Wynagrodzenie za czas dyżurów 50%," & vbCrLf &
        "14 - Wynagrodzenie za czas dyżurów 100%," & vbCrLf &
        "15 - Wynagrodzenie normalne za godz. nadliczbowe 50%," & vbCrLf &
        "16 - Wynagrodzenie normalne za godz. nadliczbowe 100%," & vbCrLf &
        "17 - Dodatki za godz. nadliczbowe 50%," & vbCrLf &
        "18 - Dodatki za godz. nadliczbowe 100%," & vbCrLf &
        "19 - Wynagrodzenie za czas płatny ponad plan," & vbCrLf &
        "20 - Dodatek za godz. nadliczbowe zadaniowe," & vbCrLf &
        "21 - Dodatki za pracę w godzinach nadliczbowych średniotygodniowych (100%)," & vbCrLf &
        "22 - Dodatki za pracę w nieoddane niedziele i święta (100%)," & vbCrLf &
        "35 - Ryczałt za dodatki," & vbCrLf &
        "32 - Ryczałt za czas pracy w godz. nocnych," & vbCrLf &
        "33 - Zaliczka za czas dyżurów," & vbCrLf &
        "34 - Ryczałt za godziny nadliczbowe," & vbCrLf &
        "36 - Wyrównanie do wynagrodzenia za czas pracy na terytorium innych krajów" & vbCrLf

    'Form reference is required by the Designer.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Registers the settings, then checks the connection. The order matters, since
    ''' Ustal_Connection runs only after all settings exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyApp_Par_Dodatkowe.AddNew("Importuj zerowe składniki płacowe (ST) <Tak/Nie>", "Nie", "SuperTacho",, {"Tak", "Nie"})
        ' Each AddNew passes a label, a default value, a group (SuperTacho, 4Trans, TSR or
        ' Wspólne), an omitted argument and, where given, the allowed values. Labels act as lookup
        ' keys, so changing one breaks any read that uses the old text.
        MyApp_Par_Dodatkowe.AddNew("Importuj zerowe atrybuty płacowe (ST) <Tak/Nie>", "Nie", "SuperTacho",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Importuj zerowe atrybuty płacowe (4T) <Tak/Nie>", "Nie", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Importuj zerowe składniki płacowe (4T) <Tak/Nie>", "Nie", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Importuj zerowe składniki płacowe (TSR)", "Nie", "TSR",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Identyfikator pracownika używany jako akronim pracownika w Optimie", "nr_sluzbowy", "4Trans",, {"kod_uniwersalny_eksport", "kod_r2_platnik", "kod_enova", "kod_system1", "nr_sluzbowy", "nazwisko_imie"})
        MyApp_Par_Dodatkowe.AddNew("Strefy czasu pracy (ST) (rozdzielone średnikiem)", "Jazda;Inne prace;Przerwa 15' (CP);Dyspozycja do CP", "SuperTacho")
        MyApp_Par_Dodatkowe.AddNew("Strefy czasu pracy (4T) (rozdzielone średnikiem)", "cp_jazda;cp_inna_praca;cp_p15", "4Trans")
        MyApp_Par_Dodatkowe.AddNew("Zaokrąglaj wartości (atrybutów i dodatków) do dwóch miejsc po przecinku <Tak/Nie>", "Tak", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy sumować diety do jednej pozycji dla pracownika <Tak/Nie>", "Tak", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy sumować diety wg kraju dla pracownika <Tak/Nie>", "Tak", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy import diet zapisywać jako cały miesiąc czy jako osobne zapisy", "jako cały miesiąc", "4Trans",, {"jako cały miesiąc", "jako osobne zapisy"})
        MyApp_Par_Dodatkowe.AddNew("(4T) Rozpoczynaj kolejną strefę pracy w dniu <od godziny rozpoczęcia pracy/od momentu zakończenia poprzedniej strefy>", "od momentu zakończenia poprzedniej strefy", "4Trans",, {"od godziny rozpoczęcia pracy", "od momentu zakończenia poprzedniej strefy"})
        MyApp_Par_Dodatkowe.AddNew("(4T) Używaj godzin rozpoczęcia i zakończenia pracy zapisanych w pliku, niezależnie od stref pracy <Tak/Nie>", "Nie", "4Trans",, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy grupować atrybuty <Tak/Nie>", "Tak", "Wspólne",, {"Tak", "Nie"})
        ' Entries are separated by '#', and each holds a code and a country name separated by ';',
        ' for example "A;Austria".
        MyApp_Par_Dodatkowe.AddNew("Lista krajów do importu Atrybutów (np. CH;Szwajcaria#A;Austria#B;Belgia# ...)", "CH;Szwajcaria#A;Austria#B;Belgia#BG;Bułgaria#CRO;Chorwacja#CY;Cypr#CZ;Czechy#D;Niemcy#DK;Dania#E;Hiszpania#EST;Estonia#F;Francja#FIN;Finlandia#GR;Grecja#H;Węgry#I;Włochy#IRL;Irlandia#L;Luksemburg#LT;Litwa#LV;Łotwa#M;Malta#NL;Holandia#P;Portugalia#PL;Polska#RO;Rumunia#S;Szwecja#SK;Słowacja#SLO;Słowenia", "Wspólne")
        MyApp_Par_Dodatkowe.AddNew("Odszukuj nieobecności w OPT po <Akronim/Nazwa>", "Akronim", "Wspólne",, {"Akronim", "Nazwa"})
        MyApp_Par_Dodatkowe.AddNew("Odszukuj dodatki w OPT po <Skrót/Nazwa>", "Skrót", "Wspólne",, {"Skrót", "Nazwa"})
        MyApp_Par_Dodatkowe.AddNew("Odszukuj atrybuty w OPT po <Nazwa/Opis>", "Nazwa", "Wspólne",, {"Nazwa", "Opis"})
        ' Load reads this setting by its exact label text to set _Pobieraj_Nazwy_Dodatkow_OPT.
        MyApp_Par_Dodatkowe.AddNew("Pobieraj nazwy dodatków z <Optimy/Pliku>", "Pliku", "Wspólne",, {"Optimy", "Pliku"})
        MyApp_Par_Dodatkowe.AddNew("Odszukuj strefy w OPT po <Akronim/Nazwa>", "Akronim", "Wspólne",, {"Akronim", "Nazwa"})
        ' Attached here rather than with a Handles clause.
        AddHandler TSCB_Wielofirmowosc.SelectedIndexChanged, AddressOf TSCB_Wielofirmowosc_SelectedIndexChanged

        Ustal_Connection(Me, True, "KB;KP", True)

        ' End stops the whole application at once, so the form is never shown when the connection
        ' setup leaves Tag False.
        If Me.Tag = False Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved data source and import type. Reading these settings with DopiszJakNieMa
    ''' adds the defaults "4T" and "Czas" when they are missing.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.SS_Dolny.Visible = True
        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        _Licencja_WersjaNr = _Licencja_WersjaNr
        JK_OPT_Wielofirmowosc(Me, True)

        Me.DGV_Dane.Rows.Clear()
        Me.DGV_Dane.Columns.Clear()
        ' For example, a stored " optimy " gives True, while "Pliku" or any other text gives
        ' False.
        _Pobieraj_Nazwy_Dodatkow_OPT = (Rejestr_Odczytaj("Pobieraj nazwy dodatków z <Optimy/Pliku>", False).ToString.Trim.ToUpper = "Optimy".ToUpper)
        JK_Mapowanie_Sprawdz_Tabele(False, True)
        JK_OPT_Wielofirmowosc_Ustaw_Last_Selected()

        ' Any stored value other than "4T" checks SuperTacho here, including "TSR". That case is
        ' handled again at the end of this method.
        If Rejestr_Odczytaj_DopiszJakNieMa("Źródło danych", "4T").ToString.Trim = "4T" Then
            Me.RB_4Trans.Checked = True
        Else
            Me.RB_SuperTacho.Checked = True
        End If
        _Load = False

        ' An unrecognised stored value leaves no import-type button checked. Only "Dodatki" also
        ' restores the payroll list combo text, which defaults to "E", and enables that combo.
        Select Case Rejestr_Odczytaj_DopiszJakNieMa("Typ importu", "Czas").ToString
            Case "Czas"
                Me.RadioButton_Czas.Checked = True
            Case "Nieobecnosci"
                Me.RadioButton_Nieobecnosci.Checked = True
            Case "Dodatki"
                Me.RadioButton_Dodatki.Checked = True
                Me.ComboBox_Lista.Text = Rejestr_Odczytaj_DopiszJakNieMa("Lista Płac", "E").ToString
                Me.ComboBox_Lista.Enabled = True
            Case "Atrybuty"
                Me.RB_Atrybuty.Checked = True
            Case "Stawki"
                Me.RadioButton_Stawki.Checked = True
            Case "Zestawienia"
                Me.RadioButton_Zestawienia.Checked = True
            Case "Diety"
                Me.RB_Diety.Checked = True
        End Select

        ' Setting Checked to False and then True makes RB_TSR raise CheckedChanged even if it was
        ' already checked. TSR then disables the time and absence types and enables the diet and
        ' attribute types.
        If Rejestr_Odczytaj_DopiszJakNieMa("Źródło danych", "4T").ToString.Trim = "TSR" Then
            Me.RB_TSR.Checked = False
            Me.RB_TSR.Checked = True
            Me.ComboBox_Lista.Enabled = True
            Me.RadioButton_Czas.Enabled = False
            Me.RadioButton_Nieobecnosci.Enabled = False
            Me.RB_Diety.Enabled = True
            Me.RB_Atrybuty.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the file filter from the selected source. When no source is checked, it calls oo()
    ''' and the dialog still opens with its previous filter.
    ''' </summary>
    Private Sub Button_Plik_Click(sender As Object, e As EventArgs) Handles Button_Plik.Click
        If RB_4Trans.Checked Then
            OpenFileDialog1.Filter = "Plik XML 4Trans|*.xml"
            OpenFileDialog1.FileName = "*.xml"
        ElseIf RB_TSR.Checked Then
            OpenFileDialog1.Filter = "Plik XLS TSR|*.xls|Plik XLSX TSR|*.xlsx"
            OpenFileDialog1.FileName = "*.xls"
        ElseIf RB_SuperTacho.Checked Then
            OpenFileDialog1.Filter = "Plik CSV SuperTacho|*.csv"
            OpenFileDialog1.FileName = "*.csv"
        Else
            oo()
        End If

        DGV_Dane.AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders)
        ' Only an OK result shows the path, imports the file and enables saving. The mapping
        ' button always follows the Save button's state. Cancelling keeps the previous data and
        ' button states.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = OpenFileDialog1.FileName
            Importuj_Dane()
            Button_Zapisz.Enabled = True
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If
        ' Runs whether or not a file was chosen. The grid is hidden while its rows are resized to
        ' all cells, then shown again.
        DGV_Dane.Visible = False
        DGV_Dane.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        DGV_Dane.Visible = True
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when the button is unchecked, so the Checked test limits the work
    ''' to the newly chosen type. It stores the type, clears the data and path, and disables Save
    ''' and mapping until a new file is imported.
    ''' </summary>
    Private Sub RadioButton_Czas_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Czas.CheckedChanged
        If _Load Then : Exit Sub : End If
        If Me.RadioButton_Czas.Checked Then
            Rejestr_Zapisz("Typ importu", "Czas", False)
            Wyczysc_Dane()
            TextBox1.Text = ""
            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Stores "Nieobecnosci", the exact value that Load's Select Case matches to restore this
    ''' option.
    ''' </summary>
    Private Sub RadioButton_Nieobecnosci_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Nieobecnosci.CheckedChanged
        If _Load Then : Exit Sub : End If
        If Me.RadioButton_Nieobecnosci.Checked Then
            Rejestr_Zapisz("Typ importu", "Nieobecnosci", False)
            Wyczysc_Dane()
            TextBox1.Text = ""
            Button_Zapisz.Enabled = False
            Button_Mapowania.Enabled = Button_Zapisz.Enabled
        End If
    End Sub

End Class
