Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Reads the same 4Trans XML as import_4Trans_dodatki, with its drivers, identifier setting, dates, rounding and
    ''' error messages, and turns every record it makes into a payroll attribute named by the record's code and
    ''' described by its name, so a per-diem becomes "DietaWirtualna" described "DietaWirtualna - państwo: &lt;symbol&gt;".
    ''' Zero amounts follow the 4T attribute setting.
    ''' </summary>
    Sub import_4Trans_atrybuty()
        import_4Trans_dodatki("Importuj zerowe atrybuty płacowe (4T) <Tak/Nie>")

        pAtrybutyPlacowe = New AtrybutyPlacowe_Class
        For Each Dodatek In pDodatkiPlacowe.DodatkiPlacowe
            Dim Atrybut As New AtrybutyPlacowe_Class.AtrybutPlacowy
            Atrybut.PracID = Dodatek.PracID
            Atrybut.Prac_Identyfikator = Dodatek.Prac_Identyfikator
            Atrybut.Prac_Imie = Dodatek.Prac_Imie
            Atrybut.Prac_Nazwisko = Dodatek.Prac_Nazwisko
            Atrybut.Wyplacaj_DataOd = Dodatek.Wyplacaj_DataOd
            Atrybut.Wyplacaj_DataDo = Dodatek.Wyplacaj_DataDo
            Atrybut.Atrybut_Nazwa = Dodatek.Dodatek_Akronim
            Atrybut.Atrybut_Opis = Dodatek.Dodatek_Nazwa
            ' Per-diem amounts are kept as read, with a dot; the others are already in the current culture.
            Atrybut.Wartosc = CDbl(Dodatek.Wartosc_1.Replace(".", ","))
            pAtrybutyPlacowe.AtrybutyPlacowe_AddNew(Atrybut)
        Next
    End Sub

End Class
