' Reads the XML file chosen in OpenFileDialog1 and fills pNieObecnosci with driver absence
' records. import_4Trans_nieobecnosci walks the root, then TRozListaKierowca, TSysKierowca,
' FRozListaNieobecnosc and TRozNieobecnosc, matching element names without regard to case, and
' adds one NieObecnosc for each TRozNieobecnosc. A registry setting, read once per call, picks
' which driver field becomes the employee identifier. Each call points pNieObecnosci at a new
' collection. Malformed XML and errors while reading values are reported in two separate message
' dialogs.
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


#Region "import_4Trans_nieobecnosci"
#Region "Class"

#End Region

    ''' <summary>
    ''' OpenFileDialog1 must already hold a file name; the file is opened and read outside both Try
    ''' blocks, so a missing or unreadable file raises to the caller instead of showing a dialog.
    ''' </summary>
    Public Sub import_4Trans_nieobecnosci()


        ' LoadXml later parses the already decoded string, so any encoding named in the XML prolog
        ' has no effect on how the bytes are read.
        Dim Kodowanie As System.Text.Encoding = System.Text.Encoding.UTF8


        Dim Czytnik As System.IO.StreamReader = New System.IO.StreamReader(OpenFileDialog1.FileName, Kodowanie)

        Dim strXML As String = Czytnik.ReadToEnd()
        Czytnik.Close()


        ' Every escaped ampersand becomes a single space before parsing, so "A&amp;B" loads as "A
        ' B".
        strXML = strXML.Replace("&amp;", " ")

        ' The collection is created before parsing, so a failed import leaves it empty, or holding
        ' the records added before the error.
        pNieObecnosci = New JK_Bibliotekax_4.JK_Struktury.NieObecnosci_Class

        ' The setting is trimmed and uppercased so it can be compared with the uppercased element
        ' names below, e.g. "kod_enova" becomes "KOD_ENOVA". "NAZWISKO_IMIE" builds the identifier
        ' from the names instead; a value that matches no case leaves the identifier empty.
        Dim Akronim_Pracownika As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator pracownika używany jako akronim pracownika w Optimie", False).ToString.Trim.ToUpper

        Try

            Dim xmlNieobecnosci As New Xml.XmlDocument
            ' With no resolver, LoadXml does not fetch external resources such as DTDs.
            xmlNieobecnosci.XmlResolver = Nothing

            xmlNieobecnosci.LoadXml(strXML)

            Try

                ' Enumerating the document yields its top-level nodes; only the element node is
                ' descended into, so the declaration and top-level comments are skipped.
                For Each xmlSTRUCT As Object In xmlNieobecnosci

                    If (TypeOf xmlSTRUCT Is Xml.XmlElement) Then

                        ' Each child node is cast to XmlElement, so a comment or text node at this
                        ' level throws and ends the import through the inner handler.
                        For Each xmlELEMENT_TRozListaKierowca As Xml.XmlElement In xmlSTRUCT
                            If xmlELEMENT_TRozListaKierowca.Name.ToUpper = "TRozListaKierowca".ToUpper Then

                                For Each xmlELEMENT_SysKierowca As Xml.XmlElement In xmlELEMENT_TRozListaKierowca
                                    If xmlELEMENT_SysKierowca.Name.ToUpper = "TSysKierowca".ToUpper Then

                                        ' These are reset for every driver, so values from the
                                        ' previous driver do not carry over.
                                        Dim KierowcaID As String = ""
                                        Dim Kierowca_imie As String = ""
                                        Dim Kierowca_nazwisko As String = ""
                                        Dim Kierowca_Identyfikator As String = ""

                                        For Each xmlK_ELEMENT_SysKierowca As Xml.XmlElement In xmlELEMENT_SysKierowca

                                            Select Case xmlK_ELEMENT_SysKierowca.Name.ToUpper

                                                Case "id".ToUpper
                                                    KierowcaID = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "imie".ToUpper
                                                    Kierowca_imie = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "imie2".ToUpper

                                                Case "nazwisko".ToUpper
                                                    Kierowca_nazwisko = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "kod_uniwersalny_eksport".ToUpper
                                                    ' Only the element named by the setting fills the
                                                    ' identifier; if it appears twice, the later text
                                                    ' wins.
                                                    If Akronim_Pracownika = "kod_uniwersalny_eksport".ToUpper Then Kierowca_Identyfikator = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "kod_r2_platnik".ToUpper
                                                    If Akronim_Pracownika = "kod_r2_platnik".ToUpper Then Kierowca_Identyfikator = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "kod_enova".ToUpper
                                                    If Akronim_Pracownika = "kod_enova".ToUpper Then Kierowca_Identyfikator = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "kod_system1".ToUpper
                                                    If Akronim_Pracownika = "kod_system1".ToUpper Then Kierowca_Identyfikator = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                Case "nr_sluzbowy".ToUpper
                                                    If Akronim_Pracownika = "nr_sluzbowy".ToUpper Then Kierowca_Identyfikator = xmlK_ELEMENT_SysKierowca.InnerText.Trim

                                                ' Absences are built while the driver's children are
                                                ' still being read, so the names and identifier are
                                                ' copied only if their elements come earlier in
                                                ' TSysKierowca; a later nazwisko leaves
                                                ' Prac_Nazwisko empty.
                                                Case "FRozListaNieobecnosc".ToUpper

                                                    For Each xmlN_ELEMENT_TRozListaNieobecnosc As Xml.XmlElement In xmlK_ELEMENT_SysKierowca
                                                        If xmlN_ELEMENT_TRozListaNieobecnosc.Name.ToUpper = "TRozNieobecnosc".ToUpper Then
                                                            Dim pNieObecnosc As New JK_Bibliotekax_4.JK_Struktury.NieObecnosci_Class.NieObecnosc

                                                            ' The driver's id element must come before its
                                                            ' absence list; otherwise KierowcaID is still empty,
                                                            ' CInt throws, and the inner handler stops the whole
                                                            ' import.
                                                            pNieObecnosc.PracID = CInt(KierowcaID)
                                                            pNieObecnosc.Prac_Imie = Kierowca_imie
                                                            pNieObecnosc.Prac_Nazwisko = Kierowca_nazwisko
                                                            ' Gives the surname, one space, then the first name,
                                                            ' using whatever was read so far.
                                                            If Akronim_Pracownika = "nazwisko_imie".ToUpper Then
                                                                pNieObecnosc.Prac_Identyfikator = Kierowca_nazwisko & " " & Kierowca_imie
                                                            Else
                                                                pNieObecnosc.Prac_Identyfikator = Kierowca_Identyfikator
                                                            End If

                                                            For Each xmlFRozListaNieobecnosc_TRozNieobecnosc As Xml.XmlElement In xmlN_ELEMENT_TRozListaNieobecnosc
                                                                Select Case xmlFRozListaNieobecnosc_TRozNieobecnosc.Name.ToUpper

                                                                    Case "RozTypDnia".ToUpper
                                                                        ' The day-type text is stored unchanged as the
                                                                        ' absence kind.
                                                                        pNieObecnosc.Rodzaj_NieObecnosc = xmlFRozListaNieobecnosc_TRozNieobecnosc.InnerText.Trim

                                                                    Case "data_od".ToUpper
                                                                        ' CDate parses with the current culture; text it
                                                                        ' cannot parse throws and ends the import. A missing
                                                                        ' data_od leaves DataOd at its default.
                                                                        pNieObecnosc.DataOd = CDate(xmlFRozListaNieobecnosc_TRozNieobecnosc.InnerText.Trim)

                                                                    Case "data_do".ToUpper
                                                                        pNieObecnosc.DataDo = CDate(xmlFRozListaNieobecnosc_TRozNieobecnosc.InnerText.Trim)
                                                                End Select
                                                            Next

                                                            ' The record is added only after all of its child
                                                            ' elements have been read. This method does not
                                                            ' check for duplicates.
                                                            pNieObecnosci.NieObecnosci_AddNew(pNieObecnosc)

                                                        End If
                                                    Next
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next


            Catch ex As Exception
                ' Covers errors while walking the tree or converting values; records added before
                ' the failure stay in pNieObecnosci.
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Blad, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End Try


        Catch ex As Exception
            ' Reached when LoadXml rejects the text as malformed XML; no records are added in that
            ' case.
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Blad, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)

        End Try


#Region "Przypisanie zdarzeń"

#End Region
#Region "Ustawienia początkowe"

#End Region

    End Sub
#End Region

End Class
