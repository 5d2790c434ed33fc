Imports Microsoft.Win32

''' <summary>
''' The program's settings in the registry: HKEY_CURRENT_USER\Software\JK\&lt;program&gt;, or ...\JK\Wspólne for values
''' shared by the author's programs.
''' </summary>
Public Module JK_Rejestry

    Private Function Klucz(Wspolny As Boolean) As RegistryKey
        Dim Program As String = "JK"
        Dim Wejscie As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        If Wejscie IsNot Nothing Then Program = Wejscie.GetName().Name
        Return Registry.CurrentUser.CreateSubKey("Software\JK\" & IIf(Wspolny, "Wspólne", Program).ToString)
    End Function

    ''' <summary>The stored value, "" when it is missing.</summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Wspolny As Boolean) As String
        Using K As RegistryKey = Klucz(Wspolny)
            Return K.GetValue(Nazwa, "").ToString
        End Using
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As Object, Wspolny As Boolean)
        Using K As RegistryKey = Klucz(Wspolny)
            K.SetValue(Nazwa, CStr(Wartosc))
        End Using
    End Sub

    ''' <summary>The stored value; when there is none, Domyslna is stored and returned.</summary>
    Public Function Rejestr_Odczytaj_DopiszJakNieMa(Nazwa As String, Domyslna As String) As String
        Using K As RegistryKey = Klucz(False)
            If K.GetValue(Nazwa) Is Nothing Then K.SetValue(Nazwa, Domyslna)
            Return K.GetValue(Nazwa).ToString
        End Using
    End Function

End Module
