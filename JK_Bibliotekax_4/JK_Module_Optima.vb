''' <summary>The login to Optima through its application object and the session the import works in.</summary>
Public Module JK_Module_Optima

    Public JK_OPT_Login As Object
    Public JK_OPT_Sesja As Object

    ''' <summary>
    ''' Logs the operator saved in the settings into the company selected in Wybor_Firmy (its acronym, before ';')
    ''' through Aplikacja; Sesja gets a new session when Utworz_Sesje. On failure sets _Bledy_Ostatni_Komunikat
    ''' (shown when Pokaz_Blad) and returns False.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Wybor_Firmy As ToolStripComboBox, Aplikacja As Object, ByRef Login As Object, Pokaz_Blad As Boolean, ByRef Sesja As Object, Utworz_Sesje As Boolean) As Boolean
        Try
            Dim Firma As String = Wybor_Firmy.Text.Split(";"c)(0).Trim
            Login = Aplikacja.Login(JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Operator Optimy", "ADMIN"), JK_Rejestry.Rejestr_Odczytaj("Hasło operatora Optimy", False), Firma)
            If Utworz_Sesje Then Sesja = Login.CreateSession()
            Return True
        Catch ex As Exception
            Dim Blad As Exception = If(ex.InnerException, ex)
            JK_Module1._Bledy_Ostatni_Komunikat = "Nie udało się zalogować do Optimy (" & Moduly & "): " & Blad.Message
            If Pokaz_Blad Then Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Logowanie do Optimy", JK_Module1._Bledy_Ostatni_Komunikat)
            Return False
        End Try
    End Function

End Module
