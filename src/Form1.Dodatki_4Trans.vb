' Reads an XML export chosen in OpenFileDialog1 and turns it into allowance records added to
' pDodatkiPlacowe. The method reads its registry settings first, loads the whole file as text and
' parses it with XmlDocument. It then walks each TRozKierowca element under the root, collecting
' identity fields, and descends into its TRozKalendarz to build one record per pay component, per
' DietaWirtualna settlement and per sanitary settlement value. Identity fields and dates live in
' locals shared across the nested loops, so in the XML they must come before the lists that use
' them.
Imports System.Math
Imports System.IO
Imports System.Text
Imports System.Xml
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Builds allowance records from the XML file chosen in OpenFileDialog1, so a file name must
    ''' already be set. Opening and reading the file happen before either Try, so an error there
    ''' goes to the caller and no message is shown here.
    ''' </summary>
    ''' <param name="Ustawienie_Zerowych">The setting that keeps zero amounts (the attribute reader passes its own).</param>
    Sub import_4Trans_dodatki(Optional Ustawienie_Zerowych As String = "Importuj zerowe składniki płacowe (4T) <Tak/Nie>")
        Dim xn As Object
        Dim xElem As XmlElement
        ' These locals hold the current TRozKierowca's values. They are reset at the start of each
        ' such element and read by every record built while walking its TRozKalendarz, so identity
        ' fields must come before TRozKalendarz inside the element for the records to carry them.
        Dim PracID As String = ""
        Dim Imie As String = ""
        Dim Nazwisko As String = ""
        Dim PracAkronim As String = ""
        ' Dates default to Now, so a record gets the current time when no data_od or data_do has
        ' been read yet for its TRozKierowca.
        Dim Wyplacaj_DataOd As Date = Now
        Dim Wyplacaj_DataDo As Date = Now
        ' Wyplacaj_Na_Liscie is only ever reset to an empty string, so every record gets an empty
        ' value here.
        Dim Wyplacaj_Na_Liscie As String = ""
        Dim Kod_DodatkuPlacowego As String = ""
        Dim KP_Nazwa_Dodatku As String = ""
        Dim Kwota As String = ""


        ' The export is read as UTF-8 whatever the file's own declaration says.
        Dim kodowanie As Encoding = Encoding.UTF8

        ' Clears any records from a previous import before new ones are added below.
        pDodatkiPlacowe = Nothing
        ' A setting switches a feature on only when its value, trimmed and upper-cased, equals
        ' TAK. So " tak " counts, and any other text does not.
        Dim Rejestr_Zaokraglaj As Boolean = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Zaokrąglaj wartości (atrybutów i dodatków) do dwóch miejsc po przecinku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"
        ' The key comes from the parameter, so a caller can point the zero-amount rule at a
        ' different setting.
        Dim Rejestr_Importuj_Zerowe As Boolean = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj(Ustawienie_Zerowych, False).ToString.Trim.ToUpper = "TAK"

        ' Upper-cased to match the upper-cased element names below. It selects which child element
        ' becomes the identifier, or NAZWISKO_IMIE for surname plus first name.
        Dim Rejestr_Akronim As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator pracownika używany jako akronim pracownika w Optimie", False).ToString.Trim.ToUpper
        Dim sr As New IO.StreamReader(OpenFileDialog1.FileName, kodowanie)
        Dim strXML As String = sr.ReadToEnd
        sr.Close()
        ' Each escaped ampersand becomes a single space before parsing, so a value written as "A
        ' &amp; B" arrives as "A" followed by three spaces and "B".
        strXML = strXML.Replace("&amp;", " ")
        Dim DodatekPlacowy As JK_Bibliotekax_4.JK_Struktury.DodatkiPlacowe_Class.DodatekPlacowy
        Try
            DodatekPlacowy = Nothing
            Dim xmlDoc As New XmlDocument()
            ' A failure in LoadXml jumps to the outer Catch and is reported as a structure error.
            ' Errors during the walk below go to the inner Catch instead.
            xmlDoc.LoadXml(strXML)

            Try
                ' Enumerating the document yields its top-level nodes, such as the declaration and
                ' the root. Only element nodes are walked, so each TRozKierowca must be a direct
                ' child of the root.
                For Each xn In xmlDoc
                    If TypeOf xn Is XmlElement Then
                        For Each xElem In xn
                            ' Both sides are upper-cased, so matching ignores case; for example,
                            ' trozkierowca matches too.
                            If xElem.Name.ToUpper = "TRozKierowca".ToUpper Then
                                ' Reset for each TRozKierowca so nothing from the previous one
                                ' leaks in. Kwota and the component code are reset only here, so
                                ' within one TRozKierowca a TRozSklPlaca that lacks kwota or typ
                                ' reuses the last value read.
                                PracID = ""
                                Nazwisko = ""
                                Imie = ""
                                PracAkronim = ""
                                Wyplacaj_DataOd = Now
                                Wyplacaj_DataDo = Now
                                Kod_DodatkuPlacowego = ""

                                KP_Nazwa_Dodatku = ""
                                Wyplacaj_Na_Liscie = ""
                                Kwota = ""

                                ' Each of these loops casts children to XmlElement. A comment node
                                ' at any of these levels makes the cast throw, and the inner Catch
                                ' then ends the whole walk while records already added stay in
                                ' place.
                                For Each xEl1 As XmlElement In xElem
                                    Select Case xEl1.Name.ToUpper

                                        Case "id".ToUpper
                                            PracID = xEl1.InnerText.Trim
                                        Case "imie".ToUpper
                                            Imie = xEl1.InnerText.Trim
                                        Case "imie2".ToUpper
                                        ' imie2 is matched but its value is not used.
                                        Case "nazwisko".ToUpper
                                            Nazwisko = xEl1.InnerText.Trim
                                        Case "kod_uniwersalny_eksport".ToUpper
                                            ' Only the element whose name equals the setting fills
                                            ' PracAkronim. With NAZWISKO_IMIE or any unlisted
                                            ' setting, none of them matches and PracAkronim stays
                                            ' empty.
                                            If Rejestr_Akronim = "kod_uniwersalny_eksport".ToUpper Then PracAkronim = xEl1.InnerText.Trim
                                        Case "kod_r2_platnik".ToUpper
                                            If Rejestr_Akronim = "kod_r2_platnik".ToUpper Then PracAkronim = xEl1.InnerText.Trim
                                        Case "kod_enova".ToUpper
                                            If Rejestr_Akronim = "kod_enova".ToUpper Then PracAkronim = xEl1.InnerText.Trim
                                        Case "kod_system1".ToUpper
                                            If Rejestr_Akronim = "kod_system1".ToUpper Then PracAkronim = xEl1.InnerText.Trim
                                        Case "nr_sluzbowy".ToUpper
                                            If Rejestr_Akronim = "nr_sluzbowy".ToUpper Then PracAkronim = xEl1.InnerText.Trim

                                        ' All records are built inside this subtree, which runs
                                        ' from TRozKalendarz through RozListaPlaca to each
                                        ' TRozPlaca.
                                        Case "TRozKalendarz".ToUpper
                                            For Each xEl1_1 As XmlElement In xEl1
                                                Select Case xEl1_1.Name.ToUpper

                                                    Case "RozListaPlaca".ToUpper
                                                        For Each xEl1_2 As XmlElement In xEl1_1
                                                            If xEl1_2.Name.ToUpper = "TRozPlaca".ToUpper Then
                                                                For Each xEl1_3 As XmlElement In xEl1_2
                                                                    Select Case xEl1_3.Name.ToUpper
                                                                        Case "data_od".ToUpper
                                                                            ' InnerText is converted to Date implicitly using
                                                                            ' the current culture, and text that cannot be
                                                                            ' converted throws into the inner Catch. The date
                                                                            ' stays in effect for later TRozPlaca elements of
                                                                            ' the same TRozKierowca until overwritten. data_od
                                                                            ' must come before RozListaSklPlaca to reach that
                                                                            ' list's records.
                                                                            Wyplacaj_DataOd = xEl1_3.InnerText.Trim
                                                                        Case "data_do".ToUpper
                                                                            Wyplacaj_DataDo = xEl1_3.InnerText.Trim
                                                                        Case "RozListaSklPlaca".ToUpper
                                                                            For Each xEl1_4 As XmlElement In xEl1_3
                                                                                Select Case xEl1_4.Name.ToUpper
                                                                                    Case "TRozSklPlaca".ToUpper
                                                                                        For Each xEl1_5 As XmlElement In xEl1_4
                                                                                            ' A TRozSklPlaca holds its amount in kwota and its
                                                                                            ' component code in typ/wartosc.
                                                                                            If xEl1_5.Name.ToUpper = "kwota".ToUpper Then
                                                                                                Kwota = xEl1_5.InnerText.Trim
                                                                                            ElseIf xEl1_5.Name.ToUpper = "typ".ToUpper Then
                                                                                                For Each xEl1_6 As XmlElement In xEl1_5
                                                                                                    If xEl1_6.Name.ToUpper = "wartosc".ToUpper Then
                                                                                                        Kod_DodatkuPlacowego = xEl1_6.InnerText.Trim
                                                                                                        ' The name is the code with a fixed prefix; for
                                                                                                        ' example, wartosc X gives "Dodatek płacowy: X".
                                                                                                        KP_Nazwa_Dodatku = "Dodatek płacowy: " + xEl1_6.InnerText.Trim
                                                                                                    End If
                                                                                                Next
                                                                                            End If
                                                                                        Next
                                                                                        ' The record is built only after every child of the
                                                                                        ' TRozSklPlaca has been read, so kwota and typ may
                                                                                        ' appear in either order. Assigning Nothing first
                                                                                        ' clears the fields set for the previous record.
                                                                                        DodatekPlacowy = Nothing
                                                                                        ' CInt throws on an empty or non-numeric id, which
                                                                                        ' ends the walk through the inner Catch.
                                                                                        DodatekPlacowy.PracID = CInt(PracID)

                                                                                        ' With the setting NAZWISKO_IMIE, the identifier is
                                                                                        ' the surname, a space and the first name; for
                                                                                        ' example, Nazwisko X and Imie Y give "X Y".
                                                                                        If Rejestr_Akronim = "nazwisko_imie".ToUpper Then
                                                                                            DodatekPlacowy.Prac_Identyfikator = Nazwisko + " " + Imie
                                                                                        Else
                                                                                            DodatekPlacowy.Prac_Identyfikator = PracAkronim
                                                                                        End If

                                                                                        DodatekPlacowy.Prac_Nazwisko = Nazwisko
                                                                                        DodatekPlacowy.Prac_Imie = Imie
                                                                                        DodatekPlacowy.Wyplacaj_DataOd = Wyplacaj_DataOd
                                                                                        DodatekPlacowy.Wyplacaj_DataDo = Wyplacaj_DataDo
                                                                                        DodatekPlacowy.Wyplacaj_Na_Liscie = Wyplacaj_Na_Liscie

                                                                                        ' The dot is swapped for a comma before CDbl, which
                                                                                        ' parses by the current culture, so this expects
                                                                                        ' comma decimals. IIf evaluates both branches, so an
                                                                                        ' empty or non-numeric Kwota throws whatever the
                                                                                        ' setting is. With rounding on, "10.125" becomes
                                                                                        ' 10.13, because AwayFromZero moves the midpoint up
                                                                                        ' where rounding to even would give 10.12.
                                                                                        DodatekPlacowy.Wartosc_1 = IIf(Rejestr_Zaokraglaj = True, Math.Round(CDbl(Kwota.Replace(".", ",")), 2, MidpointRounding.AwayFromZero), CDbl(Kwota.Replace(".", ",")))
                                                                                        DodatekPlacowy.Dodatek_Akronim = Kod_DodatkuPlacowego
                                                                                        DodatekPlacowy.Dodatek_Nazwa = KP_Nazwa_Dodatku
                                                                                        ' And binds tighter than Or, so this reads as (keep
                                                                                        ' zeros And amount = 0) Or amount <> 0. A nonzero
                                                                                        ' amount is always added, and 0 is added only when
                                                                                        ' the zero-import setting is TAK.
                                                                                        If Rejestr_Importuj_Zerowe And DodatekPlacowy.Wartosc_1 = 0 Or Not DodatekPlacowy.Wartosc_1 = 0 Then pDodatkiPlacowe.DodatkiPlacowe_AddNew(DodatekPlacowy)
                                                                                End Select
                                                                            Next
                                                                        ' The data_od and data_do of a TDlDietaWirtualna
                                                                        ' overwrite the same shared date variables, so they
                                                                        ' also apply to pay components read after it in the
                                                                        ' same TRozKierowca.
                                                                        Case "ListaDietaWirtualna".ToUpper
                                                                            For Each xEl5_2 As XmlElement In xEl1_3
                                                                                If xEl5_2.Name.ToUpper = "TDlDietaWirtualna".ToUpper Then
                                                                                    For Each xEl5_3 As XmlElement In xEl5_2
                                                                                        Select Case xEl5_3.Name.ToUpper
                                                                                            Case "data_od".ToUpper
                                                                                                Wyplacaj_DataOd = xEl5_3.InnerText.Trim
                                                                                            Case "data_do".ToUpper
                                                                                                Wyplacaj_DataDo = xEl5_3.InnerText.Trim
                                                                                            Case "ListaRozliczenieDietaWirtualna".ToUpper
                                                                                                For Each xEl6_1 As XmlElement In xEl5_3
                                                                                                    Select Case xEl6_1.Name.ToUpper
                                                                                                        Case "TDlRozliczenieDietaWirtualna".ToUpper
                                                                                                            ' Builds one record per
                                                                                                            ' TDlRozliczenieDietaWirtualna, using the identity
                                                                                                            ' fields and dates read so far and the fixed code
                                                                                                            ' DietaWirtualna.
                                                                                                            DodatekPlacowy = Nothing
                                                                                                            DodatekPlacowy.PracID = CInt(PracID)

                                                                                                            If Rejestr_Akronim = "nazwisko_imie".ToUpper Then
                                                                                                                DodatekPlacowy.Prac_Identyfikator = Nazwisko + " " + Imie
                                                                                                            Else
                                                                                                                DodatekPlacowy.Prac_Identyfikator = PracAkronim
                                                                                                            End If

                                                                                                            DodatekPlacowy.Prac_Nazwisko = Nazwisko
                                                                                                            DodatekPlacowy.Prac_Imie = Imie
                                                                                                            DodatekPlacowy.Wyplacaj_DataOd = Wyplacaj_DataOd
                                                                                                            DodatekPlacowy.Wyplacaj_DataDo = Wyplacaj_DataDo
                                                                                                            DodatekPlacowy.Wyplacaj_Na_Liscie = Wyplacaj_Na_Liscie
                                                                                                            DodatekPlacowy.Dodatek_Akronim = "DietaWirtualna"

                                                                                                            For Each xEl6_2 As XmlElement In xEl6_1
                                                                                                                If xEl6_2.Name.ToUpper = "wyl_kwota_PLN".ToUpper Then
                                                                                                                    ' The amount is kept as trimmed text here, not
                                                                                                                    ' converted to a number; the check below swaps dot
                                                                                                                    ' for comma and compares it with 0 numerically.
                                                                                                                    DodatekPlacowy.Wartosc_1 = xEl6_2.InnerText.Trim
                                                                                                                ElseIf xEl6_2.Name.ToUpper = "SysPanstwo".ToUpper Then
                                                                                                                    For Each xEl6_3 As XmlElement In xEl6_2
                                                                                                                        ' The name carries the country text from sam.
                                                                                                                        ' Without SysPanstwo/sam, the name keeps the value
                                                                                                                        ' cleared by the reset above.
                                                                                                                        If xEl6_3.Name.ToUpper = "sam".ToUpper Then DodatekPlacowy.Dodatek_Nazwa = "DietaWirtualna - państwo: " + xEl6_3.InnerText.Trim
                                                                                                                    Next
                                                                                                                End If
                                                                                                            Next
                                                                                                            ' Follows the same precedence as for pay components:
                                                                                                            ' nonzero amounts always go in, and zero ones only
                                                                                                            ' when zero import is on.
                                                                                                            If (Rejestr_Importuj_Zerowe And DodatekPlacowy.Wartosc_1.Replace(".", ",") = 0 Or Not DodatekPlacowy.Wartosc_1.Replace(".", ",") = 0) Then pDodatkiPlacowe.DodatkiPlacowe_AddNew(DodatekPlacowy)
                                                                                                    End Select
                                                                                                Next
                                                                                        End Select
                                                                                    Next
                                                                                End If
                                                                            Next
                                                                        ' Each value entry under this list becomes a record
                                                                        ' with the fixed code RozliczenieSanitariatów and
                                                                        ' the dates read so far.
                                                                        Case "DlListaSanitariatRozliczenie".ToUpper
                                                                            For Each xEl5_2 As XmlElement In xEl1_3
                                                                                If xEl5_2.Name.ToUpper = "TDlSanitariatRozliczenie".ToUpper Then
                                                                                    For Each xEl5_3 As XmlElement In xEl5_2
                                                                                        If xEl5_3.Name.ToUpper = "DlListaSanitariatRozliczenieWartosc".ToUpper Then
                                                                                            ' The driver's fields are set once per value list.
                                                                                            ' Each TDlSanitariatRozliczenieWartosc entry inside it
                                                                                            ' gets its own country name and amount.
                                                                                            DodatekPlacowy = Nothing
                                                                                            DodatekPlacowy.PracID = CInt(PracID)

                                                                                            If Rejestr_Akronim = "nazwisko_imie".ToUpper Then
                                                                                                DodatekPlacowy.Prac_Identyfikator = Nazwisko + " " + Imie
                                                                                            Else
                                                                                                DodatekPlacowy.Prac_Identyfikator = PracAkronim
                                                                                            End If

                                                                                            DodatekPlacowy.Prac_Nazwisko = Nazwisko
                                                                                            DodatekPlacowy.Prac_Imie = Imie
                                                                                            DodatekPlacowy.Wyplacaj_DataOd = Wyplacaj_DataOd
                                                                                            DodatekPlacowy.Wyplacaj_DataDo = Wyplacaj_DataDo
                                                                                            DodatekPlacowy.Wyplacaj_Na_Liscie = Wyplacaj_Na_Liscie
                                                                                            DodatekPlacowy.Dodatek_Akronim = "RozliczenieSanitariatów"

                                                                                            For Each xEl6_1 As XmlElement In xEl5_3
                                                                                                If xEl6_1.Name.ToUpper = "TDlSanitariatRozliczenieWartosc".ToUpper Then
                                                                                                    ' Cleared for each entry so that one missing
                                                                                                    ' SysPanstwo or wyl_kwota_PLN does not inherit the
                                                                                                    ' previous entry's name or amount. The guard below
                                                                                                    ' tests for exactly this Nothing amount.
                                                                                                    DodatekPlacowy.Dodatek_Nazwa = Nothing
                                                                                                    DodatekPlacowy.Wartosc_1 = Nothing
                                                                                                    For Each xEl6_2 As XmlElement In xEl6_1
                                                                                                        If xEl6_2.Name.ToUpper = "SysPanstwo".ToUpper Then
                                                                                                            For Each xEl6_3 As XmlElement In xEl6_2
                                                                                                                If xEl6_3.Name.ToUpper = "sam".ToUpper Then
                                                                                                                    DodatekPlacowy.Dodatek_Nazwa = "RozliczenieSanitariatów - państwo: " + xEl6_3.InnerText.Trim
                                                                                                                End If

                                                                                                            Next
                                                                                                        ElseIf xEl6_2.Name.ToUpper = "wyl_kwota_PLN".ToUpper Then
                                                                                                            ' Stored as text, as with DietaWirtualna, and
                                                                                                            ' compared numerically with 0 only in the guard.
                                                                                                            DodatekPlacowy.Wartosc_1 = xEl6_2.InnerText.Trim
                                                                                                        End If

                                                                                                    Next
                                                                                                    ' Added after all children of the entry are read, so
                                                                                                    ' element order inside it does not matter. An entry
                                                                                                    ' without an amount adds nothing. The same And/Or rule
                                                                                                    ' as above decides whether a zero is kept.
                                                                                                    If DodatekPlacowy.Wartosc_1 IsNot Nothing AndAlso (Rejestr_Importuj_Zerowe And DodatekPlacowy.Wartosc_1.Replace(".", ",") = 0 Or Not DodatekPlacowy.Wartosc_1.Replace(".", ",") = 0) Then pDodatkiPlacowe.DodatkiPlacowe_AddNew(DodatekPlacowy)
                                                                                                End If
                                                                                            Next
                                                                                        End If
                                                                                    Next
                                                                                End If
                                                                            Next

                                                                    End Select


                                                                Next
                                                            End If
                                                        Next
                                                End Select


                                            Next

                                    End Select
                                Next
                            End If

                        Next
                    End If
                Next
            Catch ex As Exception
                ' Shown when anything fails while walking the parsed document; records added
                ' before the failure remain in pDodatkiPlacowe.
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Zielony, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End Try
        Catch ex As Exception
            ' Reached when LoadXml rejects the text. The walk never starts, so no records are
            ' added.
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Zielony, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
        End Try
    End Sub
End Class
