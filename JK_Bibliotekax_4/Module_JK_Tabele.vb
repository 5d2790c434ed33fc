''' <summary>
''' Data access on the company database: the open connection, the command that runs the program's SQL
''' text as it is, and the status strip texts about both.
''' </summary>
Public Module Module_JK_Tabele

    Public Connection_Baza As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand

    Public _Serwer As String = ""
    Public _Serwer_Integrated_Security As Boolean = False
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Baza As String = ""
    Public _Serwer_Baza_Akronim As String = ""

    ''' <summary>The form whose status strip shows the connection and the last database message.</summary>
    Public _Forma_Statusu As Form_Pusta

    Dim _Ostatni_Komunikat_Bazy As String = ""

    Public Function Polaczenie_Tekst(Baza As String) As String
        Return "Data Source=" & _Serwer & ";Initial Catalog=" & Baza & ";" &
            IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString
    End Function

    ''' <summary>Replaces Connection_Baza with a new open connection to Baza; throws when it can't be opened.</summary>
    Public Sub Polacz_Baze(Baza As String)
        Dim Nowe As New SqlConnection(Polaczenie_Tekst(Baza))
        Nowe.Open()
        Try
            If Connection_Baza IsNot Nothing Then Connection_Baza.Close()
        Catch ex As Exception
        End Try
        Connection_Baza = Nowe
        Tabela_WykonajPolecenie_Baza_Command = New SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = 15, .CommandType = CommandType.Text}
        _Serwer_Baza = Baza
        Tabeal_STAT()
    End Sub

    Private Function Polecenie(Sql As String, Timeout As Integer) As SqlCommand
        If Tabela_WykonajPolecenie_Baza_Command Is Nothing OrElse Tabela_WykonajPolecenie_Baza_Command.Connection IsNot Connection_Baza Then
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = 15}
        End If
        Tabela_WykonajPolecenie_Baza_Command.Parameters.Clear()
        Tabela_WykonajPolecenie_Baza_Command.CommandText = Sql
        If Timeout > 0 Then Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = Timeout
        Return Tabela_WykonajPolecenie_Baza_Command
    End Function

    Private Sub Zapisz_Blad(Sql As String, ex As Exception, Pokaz_Komunikat As Boolean)
        _Ostatni_Komunikat_Bazy = ex.Message
        JK_Module1._Bledy_Ostatni_Komunikat = ex.Message
        Module_LOG.LOG_Zapisz_do_LOGu("Błąd SQL: " & ex.Message & " => " & Sql, "", "Ścieżka do plików LOG")
        If Pokaz_Komunikat Then Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd", ex.Message)
    End Sub

    ''' <summary>
    ''' SELECT [DISTINCT] [TOP (n)] Pola FROM Tabela [WHERE Warunek] [ORDER BY Sortowanie] with the caller's text as it
    ''' is. An error gives an empty table, logged.
    ''' </summary>
    Public Function Tabela_Select(Pola As String, Tabela As String, Warunek As String, Sortowanie As String, Optional Distinct As Boolean = False, Optional Top As Integer = 0) As DataTable
        Dim Sql As String = "SELECT " & IIf(Distinct, "DISTINCT ", "") & IIf(Top > 0, "TOP (" & Top & ") ", "") & Pola & " FROM " & Tabela &
            IIf(Warunek.Trim <> "", " WHERE " & Warunek, "") & IIf(Sortowanie.Trim <> "", " ORDER BY " & Sortowanie, "")
        Dim Wynik As New DataTable
        Try
            Using Adapter As New SqlDataAdapter(Polecenie(Sql, 0))
                Adapter.Fill(Wynik)
            End Using
        Catch ex As Exception
            Zapisz_Blad(Sql, ex, False)
            Wynik = New DataTable
        End Try
        Return Wynik
    End Function

    ''' <summary>Inserts one row and returns its id (the Pole_Zwracane column, else Pole_ID); 0 on failure.</summary>
    Public Function Tabela_Insert(Tabela As String, Pola As String, Wartosci As String, Pole_ID As String, Pole_Zwracane As String, Pokaz_Komunikat As Boolean, Timeout As Integer) As Integer
        Dim Sql As String = "INSERT INTO " & Tabela & " (" & Pola & ") OUTPUT INSERTED." & IIf(Pole_Zwracane <> "", Pole_Zwracane, Pole_ID) & " VALUES (" & Wartosci & ")"
        Try
            Return CInt(Polecenie(Sql, Timeout).ExecuteScalar())
        Catch ex As Exception
            Zapisz_Blad(Sql, ex, Pokaz_Komunikat)
            Return 0
        End Try
    End Function

    ''' <summary>Runs the SQL text and returns the number of rows it affected, -1 on an error.</summary>
    Public Function Tabela_WykonajPolecenie(Sql As String, Pokaz_Komunikat As Boolean, Timeout As Integer) As Integer
        Try
            Return Polecenie(Sql, Timeout).ExecuteNonQuery()
        Catch ex As Exception
            Zapisz_Blad(Sql, ex, Pokaz_Komunikat)
            Return -1
        End Try
    End Function

    ''' <summary>Runs the SQL text; returns Tekst_OK, or Tekst_Blad (with the error on a new line when Dopisz_Blad).</summary>
    Public Function Tabela_WykonajPolecenie_Message(Sql As String, Pokaz_Komunikat As Boolean, Tekst_OK As String, Tekst_Blad As String, Dopisz_Blad As Boolean) As String
        Try
            Polecenie(Sql, 0).ExecuteNonQuery()
            Return Tekst_OK
        Catch ex As Exception
            Zapisz_Blad(Sql, ex, Pokaz_Komunikat)
            Return Tekst_Blad & IIf(Dopisz_Blad, vbNewLine & ex.Message, "").ToString
        End Try
    End Function

    ''' <summary>Shows the server and database of Connection_Baza in the status strip.</summary>
    Public Sub Tabeal_STAT()
        If _Forma_Statusu Is Nothing OrElse Connection_Baza Is Nothing Then Exit Sub
        _Forma_Statusu.TSL_Status.Text = Connection_Baza.DataSource & " / " & Connection_Baza.Database & " (" & Connection_Baza.State.ToString & ")"
    End Sub

    ''' <summary>Shows Tekst, or when it is empty the last database error, beside the connection in the status strip.</summary>
    Public Sub Tabeal_Komunikaty(Tekst As String)
        If _Forma_Statusu Is Nothing Then Exit Sub
        _Forma_Statusu.TSL_Status.ToolTipText = IIf(Tekst <> "", Tekst, _Ostatni_Komunikat_Bazy).ToString
    End Sub

End Module
