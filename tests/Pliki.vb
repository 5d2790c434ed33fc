''' <summary>Small source files in the layouts the readers take, written as the tests need them.</summary>
Public Module Pliki

    ''' <summary>A 4Trans driver as the time, pay-component and per-diem readers walk it (TRozKierowca).</summary>
    Public Function Kierowca_4T(Id As String, Imie As String, Nazwisko As String, Nr As String, ParamArray Zawartosc As XElement()) As XElement
        Return <TRozKierowca><id><%= Id %></id><imie><%= Imie %></imie><nazwisko><%= Nazwisko %></nazwisko>
                   <nr_sluzbowy><%= Nr %></nr_sluzbowy><kod_enova><%= "E" & Nr %></kod_enova>
                   <TRozKalendarz><%= Zawartosc %></TRozKalendarz></TRozKierowca>
    End Function

    ''' <summary>One day of the 4Trans calendar; Strefy are (element name, minutes).</summary>
    Public Function Dzien_4T(Data As String, Typ As String, Od As String, Do_ As String, ParamArray Strefy As String()) As XElement
        Dim Dzien = <TRozKalDzien><data><%= Data %></data><typ_dnia><symbol><%= Typ %></symbol></typ_dnia><godz_od><%= Od %></godz_od><godz_do><%= Do_ %></godz_do></TRozKalDzien>
        For i As Integer = 0 To Strefy.Length - 1 Step 2
            Dzien.Add(New XElement(Strefy(i), Strefy(i + 1)))
        Next
        Return Dzien
    End Function

    ''' <summary>A pay period (TRozPlaca) with pay components (code, amount) and per-diem settlements (country, amount).</summary>
    Public Function Placa_4T(Od As String, Do_ As String, Skladniki As String(), Optional Diety As String() = Nothing) As XElement
        Dim Placa = <RozListaPlaca><TRozPlaca><data_od><%= Od %></data_od><data_do><%= Do_ %></data_do><RozListaSklPlaca/></TRozPlaca></RozListaPlaca>
        For i As Integer = 0 To Skladniki.Length - 1 Step 2
            Placa...<RozListaSklPlaca>(0).Add(<TRozSklPlaca><kwota><%= Skladniki(i + 1) %></kwota><typ><wartosc><%= Skladniki(i) %></wartosc></typ></TRozSklPlaca>)
        Next
        If Diety IsNot Nothing Then
            Dim Lista = <ListaRozliczenieDietaWirtualna/>
            For i As Integer = 0 To Diety.Length - 1 Step 2
                Lista.Add(<TDlRozliczenieDietaWirtualna><wyl_kwota_PLN><%= Diety(i + 1) %></wyl_kwota_PLN><SysPanstwo><sam><%= Diety(i) %></sam></SysPanstwo></TDlRozliczenieDietaWirtualna>)
            Next
            Placa.<TRozPlaca>(0).Add(<ListaDietaWirtualna><TDlDietaWirtualna><%= Lista %></TDlDietaWirtualna></ListaDietaWirtualna>)
        End If
        Return Placa
    End Function

    Public Function Plik_4T(ParamArray Kierowcy As XElement()) As String
        Return Plik("<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & <TRozLista><%= Kierowcy %></TRozLista>.ToString, "xml")
    End Function

    ''' <summary>A 4Trans absence file: drivers (id, first name, surname, number) each with one absence (type, from, to).</summary>
    Public Function Nieobecnosci_4T(ParamArray Dane As String()) As String
        Dim Lista = <TRozListaKierowca/>
        For i As Integer = 0 To Dane.Length - 1 Step 7
            Lista.Add(<TSysKierowca><id><%= Dane(i) %></id><imie><%= Dane(i + 1) %></imie><nazwisko><%= Dane(i + 2) %></nazwisko><nr_sluzbowy><%= Dane(i + 3) %></nr_sluzbowy>
                          <FRozListaNieobecnosc><TRozNieobecnosc><RozTypDnia><%= Dane(i + 4) %></RozTypDnia><data_od><%= Dane(i + 5) %></data_od><data_do><%= Dane(i + 6) %></data_do></TRozNieobecnosc></FRozListaNieobecnosc>
                      </TSysKierowca>)
        Next
        Return Plik(<Lista><%= Lista %></Lista>.ToString, "xml")
    End Function

    ''' <summary>A SuperTacho CSV in Windows-1250.</summary>
    Public Function Plik_ST(ParamArray Linie As String()) As String
        Return Plik(String.Join(vbCrLf, Linie) & vbCrLf, "csv", Text.Encoding.GetEncoding(1250))
    End Function

    ''' <summary>A SuperTacho month of working time: the driver, March 2026, and one zone row worked on the first days.</summary>
    Public Function Czas_ST(Kierowca As String, Strefa As String, ParamArray Czasy As String()) As String
        Dim Dni = Enumerable.Range(0, 31)
        Return Plik_ST("Kierowca;" & Kierowca, "Miesiąc;01.03.2026",
                       "Typ dnia;" & String.Join(";", Dni.Select(Function(d) If(d = 1, "S", "P"))),
                       "Rozpoczęcie dnia;" & String.Join(";", Dni.Select(Function(d) "06:30")),
                       Strefa & ";" & String.Join(";", Dni.Select(Function(d) If(d < Czasy.Length, Czasy(d), "-"))))
    End Function

End Module
