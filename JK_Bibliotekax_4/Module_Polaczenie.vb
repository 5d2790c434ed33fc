''' <summary>
''' Connecting to the SQL server (settings in the registry, asked for in JK_Form_Polaczenie when they don't work) and
''' the company selector filled from the configuration database.
''' </summary>
Public Module Module_Polaczenie

    Public Const Baza_Konfiguracyjna As String = "CDN_KNF_Konfiguracja"

    ''' <summary>The form whose selector JK_OPT_Wielofirmowosc filled last.</summary>
    Public Forma_Wielofirmowosci As Form_Pusta

    ''' <summary>
    ''' Reads the server settings from the registry and opens Connection_Baza on the last chosen company (else the first
    ''' company of the configuration). When that fails and Pokaz is True, asks for the settings (stored when Zapisz is
    ''' True) and tries again. Forma.Tag = True when connected, False when cancelled.
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Zapisz As Boolean, Moduly As String, Pokaz As Boolean)
        _Serwer = JK_Rejestry.Rejestr_Odczytaj("Serwer", False).Trim
        _Serwer_Integrated_Security = Tak(JK_Rejestry.Rejestr_Odczytaj("Serwer_Integrated_Security", False))
        _Serwer_User = JK_Rejestry.Rejestr_Odczytaj("Serwer_User", False)
        _Serwer_Haslo = JK_Rejestry.Rejestr_Odczytaj("Serwer_Haslo", False)
        Dim Baza As String = JK_Rejestry.Rejestr_Odczytaj("Ostatnia firma", False).Trim

        Do
            Dim Blad As String
            Try
                If _Serwer = "" Then Throw New Exception("Nie podano serwera SQL.")
                If Baza = "" Then Baza = Pierwsza_Baza()
                If Baza = "" Then Throw New Exception("Brak firm w bazie " & Baza_Konfiguracyjna & ".")
                Polacz_Baze(Baza)
                Forma.Tag = True
                Exit Sub
            Catch ex As Exception
                Blad = ex.Message
            End Try

            If Not Pokaz Then
                Forma.Tag = False
                Exit Sub
            End If
            Using Okno As New JK_Form_Polaczenie
                Okno.TB_Serwer.Text = _Serwer
                Okno.CB_Windows.Checked = _Serwer_Integrated_Security
                Okno.TB_Uzytkownik.Text = _Serwer_User
                Okno.TB_Haslo.Text = _Serwer_Haslo
                Okno.Label_Blad.Text = Blad
                If Okno.ShowDialog() <> DialogResult.OK Then
                    Forma.Tag = False
                    Exit Sub
                End If
                _Serwer = Okno.TB_Serwer.Text.Trim
                _Serwer_Integrated_Security = Okno.CB_Windows.Checked
                _Serwer_User = Okno.TB_Uzytkownik.Text.Trim
                _Serwer_Haslo = Okno.TB_Haslo.Text
            End Using
            If Zapisz Then
                JK_Rejestry.Rejestr_Zapisz("Serwer", _Serwer, False)
                JK_Rejestry.Rejestr_Zapisz("Serwer_Integrated_Security", _Serwer_Integrated_Security.ToString, False)
                JK_Rejestry.Rejestr_Zapisz("Serwer_User", _Serwer_User, False)
                JK_Rejestry.Rejestr_Zapisz("Serwer_Haslo", _Serwer_Haslo, False)
            End If
            ' The remembered company may be the one that failed: the next try takes the first company.
            Baza = ""
        Loop
    End Sub

    Private Function Tak(Wartosc As String) As Boolean
        Return {"TRUE", "1", "TAK"}.Contains(Wartosc.Trim.ToUpper)
    End Function

    ''' <summary>Company list of the configuration database: Baz_Nazwa, Baz_NazwaFirmy, Baz_NazwaBazy by Baz_BazId.</summary>
    Private Function Lista_Firm() As DataTable
        Dim Tabela As New DataTable
        Using Polaczenie As New SqlConnection(Polaczenie_Tekst(Baza_Konfiguracyjna))
            Polaczenie.Open()
            Using Adapter As New SqlDataAdapter("SELECT Baz_Nazwa, Baz_NazwaFirmy, Baz_NazwaBazy FROM CDN.Bazy ORDER BY Baz_BazId", Polaczenie)
                Adapter.Fill(Tabela)
            End Using
        End Using
        Return Tabela
    End Function

    Private Function Pierwsza_Baza() As String
        Dim Tabela As DataTable = Lista_Firm()
        If Tabela.Rows.Count = 0 Then Return ""
        Return Tabela.Rows(0)("Baz_NazwaBazy").ToString.Trim
    End Function

    ''' <summary>Fills Forma.TSCB_Wielofirmowosc with the companies ("acronym;name", value = database).</summary>
    Public Sub JK_OPT_Wielofirmowosc(Forma As Form_Pusta, Pokaz As Boolean)
        Forma_Wielofirmowosci = Forma
        Forma.TSCB_Wielofirmowosc.Items.Clear()
        Try
            For Each Wiersz As DataRow In Lista_Firm().Rows
                Forma.TSCB_Wielofirmowosc.Items.Add(New Firma_Element With {
                    .Akronim = Wiersz("Baz_Nazwa").ToString.Trim,
                    .Nazwa = Wiersz("Baz_NazwaFirmy").ToString.Trim,
                    .value = Wiersz("Baz_NazwaBazy").ToString.Trim})
            Next
        Catch ex As Exception
            If Pokaz Then Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Lista firm", "Nie udało się odczytać listy firm:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>Selects the company remembered as "Ostatnia firma" (else the first), which raises SelectedIndexChanged.</summary>
    Public Sub JK_OPT_Wielofirmowosc_Ustaw_Last_Selected()
        If Forma_Wielofirmowosci Is Nothing Then Exit Sub
        Dim Lista As ToolStripComboBox = Forma_Wielofirmowosci.TSCB_Wielofirmowosc
        If Lista.Items.Count = 0 Then Exit Sub
        Dim Ostatnia As String = JK_Rejestry.Rejestr_Odczytaj("Ostatnia firma", False).Trim
        Dim Indeks As Integer = 0
        For i As Integer = 0 To Lista.Items.Count - 1
            If String.Equals(CType(Lista.Items(i), Firma_Element).value, Ostatnia, StringComparison.OrdinalIgnoreCase) Then
                Indeks = i
                Exit For
            End If
        Next
        Lista.SelectedIndex = Indeks
    End Sub

End Module

''' <summary>The connection dialog: server, Windows or SQL login, user, password and the last error.</summary>
Public Class JK_Form_Polaczenie
    Inherits Form

    Public TB_Serwer As New TextBox
    Public WithEvents CB_Windows As New CheckBox
    Public TB_Uzytkownik As New TextBox
    Public TB_Haslo As New TextBox
    Public Label_Blad As New Label
    Public Button_OK As New Button
    Public Button_Anuluj As New Button

    Public Sub New()
        Ustaw_Dialog(Me, "Połączenie z serwerem SQL", Button_OK, Button_Anuluj)
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(400, 250)

        Dim Y As Integer = 14
        For Each Para In {Tuple.Create("Serwer:", CType(TB_Serwer, Control)), Tuple.Create("", CType(CB_Windows, Control)),
                          Tuple.Create("Użytkownik:", CType(TB_Uzytkownik, Control)), Tuple.Create("Hasło:", CType(TB_Haslo, Control))}
            If Para.Item1 <> "" Then Controls.Add(New Label With {.Text = Para.Item1, .AutoSize = True, .Location = New Point(12, Y + 3)})
            Para.Item2.SetBounds(110, Y, 276, 22)
            Controls.Add(Para.Item2)
            Y += 30
        Next
        TB_Serwer.Name = "TB_Serwer" : TB_Uzytkownik.Name = "TB_Uzytkownik" : TB_Haslo.Name = "TB_Haslo"
        CB_Windows.Text = "Logowanie Windows (zintegrowane)"
        TB_Haslo.UseSystemPasswordChar = True
        Label_Blad.ForeColor = Color.DarkRed
        Label_Blad.SetBounds(12, Y, 374, 250 - Y - 48)
        Button_OK.Location = New Point(206, 212)
        Button_Anuluj.Location = New Point(301, 212)
        Controls.AddRange(New Control() {Label_Blad, Button_OK, Button_Anuluj})
    End Sub

    Private Sub CB_Windows_CheckedChanged(sender As Object, e As EventArgs) Handles CB_Windows.CheckedChanged
        TB_Uzytkownik.Enabled = Not CB_Windows.Checked
        TB_Haslo.Enabled = Not CB_Windows.Checked
    End Sub

End Class
