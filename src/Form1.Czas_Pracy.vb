' Imports drivers' working-time records from two file formats into the shared pDniPracy
' collection, with one record per driver, day and active work zone. Both importers read the file
' named in OpenFileDialog1 and reset pDniPracy first. Each also reads a semicolon-separated list
' of zone names from a setting, upper-cased, which decides which rows or elements produce records.
' The SuperTacho reader walks a Windows-1250 text file line by line, keeping the driver, month,
' day types and start times from earlier rows as state for the zone rows that follow. The 4Trans
' reader loads a UTF-8 XML document and walks driver, calendar and day elements, computing each
' zone's end from its minute count.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports System.IO
Imports System.Text


Partial Public Class Form1
  Inherits JK_Bibliotekax_4.Form_Pusta

  ''' <summary>
  ''' After a sort the rows are refit, so each row's height again matches the contents of all its
  ''' cells.
  ''' </summary>
  Private Sub DGV_Dane_Sorted(sender As Object, e As EventArgs) Handles DGV_Dane.Sorted
    DGV_Dane.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
  End Sub

  ''' <summary>
  ''' Rows are told apart by their first cell. The "Kierowca", "Miesiąc", "Typ dnia" and
  ''' "Rozpoczęcie dnia" rows only set state, so they must come before the zone rows they apply to.
  ''' A zone row uses whatever was read last, and until a month row is seen it covers 28 days. Each
  ''' zone row then yields one record per day of the month whose cell is not "-".
  ''' </summary>
  Sub import_SuperTacho_czasPracy()
    Dim enc As System.Text.Encoding
    enc = System.Text.Encoding.GetEncoding("Windows-1250")

    pDniPracy = Nothing

    Dim AktywneNazwyStref() As String
    ' The setting's names and each row's first cell are both upper-cased, so zone matching ignores
    ' case.
    AktywneNazwyStref = Rejestr_Odczytaj("Strefy czasu pracy (ST) (rozdzielone średnikiem)", False).ToString.Split(";")
    For i_Str As Integer = 0 To AktywneNazwyStref.Length - 1
      AktywneNazwyStref(i_Str) = AktywneNazwyStref(i_Str).ToUpper
    Next i_Str

    Dim streamReader As IO.StreamReader
    streamReader = New IO.StreamReader(OpenFileDialog1.FileName, enc)

    Dim LineIn As String
    LineIn = streamReader.ReadLine

    Dim pDzienPracy As DniPracy_Class.DzienPracy = Nothing

    Dim pPracownik As String = ""

    Dim pDataSymbol As String = ""
    Dim pDzienWMiesiacu As Integer = 28
    Dim pStrefy() As String = {}
    Dim pGodziny() As String = {}
    Dim pRozpoczęcie() As String = {}
    Dim DataPliku As Date = Nothing

    While Not IsNothing(LineIn)
      Try
        Dim pElementPliku As String = LineIn.Split(";")(0).Trim.ToUpper

        If pElementPliku = "Kierowca".ToUpper Then
          pPracownik = LineIn.Split(";")(1).Trim
        ElseIf pElementPliku = "Miesiąc".ToUpper Then
          Try
            DataPliku = JK_Data_Parse(LineIn.Split(";")(1).Trim, "").Value

            pDataSymbol = Format(DataPliku, "yyyy-MM-dd")
            pDzienWMiesiacu = DateTime.DaysInMonth(Year(DataPliku), Month(DataPliku))
          Catch ex As Exception
            ' Fallback when the month cell does not parse: the first three characters are dropped,
            ' and the rest is read as "MM.yyyy". For example, "dd.03.yyyy" becomes "03.yyyy",
            ' which gives 31 days and records dated in March.
            pDataSymbol = Mid(LineIn.Split(";")(1).Trim, 4)
            pDzienWMiesiacu = DateTime.DaysInMonth(CInt(pDataSymbol.Split(".")(1)), CInt(pDataSymbol.Split(".")(0)))
            DataPliku = DateSerial(CInt(pDataSymbol.Split(".")(1)), CInt(pDataSymbol.Split(".")(0)), 1)
          End Try
        ElseIf pElementPliku = "Typ dnia".ToUpper Then
          ' Day-type symbols and start times are stored with index 0 for day 1, which matches the
          ' zone row's cell at i_Dzien + 1.
          pStrefy = Mid(LineIn, InStr(LineIn, ";") + 1).Split(";")
        ElseIf pElementPliku = "Rozpoczęcie dnia".ToUpper Then
          pRozpoczęcie = Mid(LineIn, InStr(LineIn, ";") + 1).Split(";")
        ElseIf AktywneNazwyStref.Contains(LineIn.Split(";")(0).Trim.ToUpper) Then
          pGodziny = Mid(LineIn, InStr(LineIn, ";") + 1).Split(";")

          Dim pGodzinaOd As Date = Nothing

          For i_Dzien As Integer = 0 To pDzienWMiesiacu - 1
            ' "-" marks a day with no time in this zone. Any other cell is read as a duration in
            ' H:MM:SS or HH:MM:SS form.
            If LineIn.Split(";")(i_Dzien + 1).Trim <> "-" Then
              pDzienPracy = Nothing

              With pDzienPracy
                .Prac_Nazwisko = pPracownik
                .Data = Format(DataPliku, "yyyy-MM") & "-" & Format(i_Dzien + 1, "00")

                ' The day's start, for example "6:30", gets ":00" appended and becomes a Date, so
                ' the zone's duration can be added to it.
                pGodzinaOd = pRozpoczęcie(i_Dzien) & ":00"
                .GodzinaOd = Format(pGodzinaOd, "HH:mm:ss")

                ' A shorter cell is taken as having single-digit hours and is padded with "0", so
                ' fixed positions 1, 4 and 7 still hold hours, minutes and seconds. For example, a
                ' start of 6:30 and a cell of "8:15:00" become "08:15:00", giving 06:30:00 to
                ' 14:45:00.
                If LineIn.Split(";")(i_Dzien + 1).Trim.Length < 8 Then
                  Dim pGodzinaDo_Data As Date = pGodzinaOd
                  pGodzinaDo_Data = pGodzinaDo_Data.AddHours(Mid("0" & LineIn.Split(";")(i_Dzien + 1).Trim, 1, 2))
                  pGodzinaDo_Data = pGodzinaDo_Data.AddMinutes(Mid("0" & LineIn.Split(";")(i_Dzien + 1).Trim, 4, 2))
                  ' Only the time of day is kept, so an end past midnight shows an earlier clock
                  ' time than the start: a start of 20:00 plus 6:00:00 gives 02:00:00.
                  .GodzinaDo = Format(pGodzinaDo_Data.AddSeconds(Mid("0" & LineIn.Split(";")(i_Dzien + 1).Trim, 7, 2)), "HH:mm:ss")
                Else
                  Dim pGodzinaDo_Data As Date = pGodzinaOd
                  pGodzinaDo_Data = pGodzinaDo_Data.AddHours(Mid(LineIn.Split(";")(i_Dzien + 1).Trim, 1, 2))
                  pGodzinaDo_Data = pGodzinaDo_Data.AddMinutes(Mid(LineIn.Split(";")(i_Dzien + 1).Trim, 4, 2))
                  .GodzinaDo = Format(pGodzinaDo_Data.AddSeconds(Mid(LineIn.Split(";")(i_Dzien + 1).Trim, 7, 2)), "HH:mm:ss")
                End If

                .StrefaPracy = LineIn.Split(";")(0).Trim.ToUpper

                ' Symbols are matched ignoring case. "WO" is a day off with OdbiorNadgodzin set to
                ' "Wo", and any unknown symbol counts as a work day.
                Select Case pStrefy(i_Dzien).ToUpper
                  Case "P".ToUpper
                    .Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Praca
                    .OdbiorNadgodzin = ""
                  Case "W".ToUpper
                    .Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Wolne
                    .OdbiorNadgodzin = ""
                  Case "Wo".ToUpper
                    .Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Wolne
                    .OdbiorNadgodzin = "Wo"
                  Case "S".ToUpper
                    .Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Swięto
                    .OdbiorNadgodzin = ""
                  Case Else
                    .Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Praca
                    .OdbiorNadgodzin = ""
                End Select

                ' Records added for earlier days of this row stay in pDniPracy even if a later
                ' day's cell throws and the outer handler skips the rest of the row.
                pDniPracy.DniPracy_AddNew(pDzienPracy)
              End With
            End If
          Next
        End If

        ' A failed read ends the loop, and the stream is still closed after it.
        Try
          LineIn = streamReader.ReadLine
        Catch ex As Exception
          Exit While
        End Try
      Catch ex As Exception
        ' A line that can't be read into records is skipped: reading goes on with the next one.
        LineIn = streamReader.ReadLine
      End Try
    End While
    streamReader.Close()
  End Sub

  ''' <summary>
  ''' Records copy the driver's id, imie and nazwisko at the moment zone elements are met, so those
  ''' must come before TRozKalendarz. Within a TRozKalDzien, data, typ_dnia and godz_od must
  ''' likewise come before the zone elements. These values are held per driver rather than per day,
  ''' so a day that lacks one of them keeps the previous day's value.
  ''' </summary>
  Sub import_4Trans_czasPracy()
    Dim enc As System.Text.Encoding
    enc = System.Text.Encoding.UTF8

    pDniPracy = Nothing

    Dim AktywneNazwyStref() As String
    AktywneNazwyStref = Rejestr_Odczytaj("Strefy czasu pracy (4T) (rozdzielone średnikiem)", False).ToString.Split(";")
    For i_Str As Integer = 0 To AktywneNazwyStref.Length - 1
      AktywneNazwyStref(i_Str) = AktywneNazwyStref(i_Str).ToUpper
    Next i_Str

    Dim streamReader As IO.StreamReader
    streamReader = New IO.StreamReader(OpenFileDialog1.FileName, enc)

    Dim strXML As String
    strXML = streamReader.ReadToEnd
    streamReader.Close()

    ' Every "&amp;" becomes a space before parsing, so escaped ampersands in the text reach the
    ' records as spaces.
    strXML = strXML.Replace("&amp;", " ")

    Dim pDzienPracy As DniPracy_Class.DzienPracy = Nothing

    ' True only when the setting matches the "od momentu zakończenia poprzedniej strefy" phrase,
    ' ignoring case. Any other value starts every zone at the day's godz_od.
    Dim NastepnaStrefaOdKoncaPoprzedniej As Boolean = Rejestr_Odczytaj("(4T) Rozpoczynaj kolejną strefę pracy w dniu <od godziny rozpoczęcia pracy/od momentu zakończenia poprzedniej strefy>", False).ToString.Trim.ToUpper = "od momentu zakończenia poprzedniej strefy".ToUpper
    ' "TAK" in any case makes each zone record take the file's godz_od and godz_do unchanged,
    ' ignoring the zone's minutes.
    Dim Uzywaj_GodzinyWPliku As Boolean = Rejestr_Odczytaj("(4T) Używaj godzin rozpoczęcia i zakończenia pracy zapisanych w pliku, niezależnie od stref pracy <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK".ToUpper

    Try
      Dim xmlDoc As New Xml.XmlDocument
      xmlDoc.LoadXml(strXML)

      Try

        ' The document's element child is the root. Its TRozKierowca children are the drivers, and
        ' its other children are passed over.
        For Each item_XML In xmlDoc
          If TypeOf item_XML Is Xml.XmlElement Then
            For Each xmlPracownik As Xml.XmlElement In item_XML
              If xmlPracownik.Name.ToUpper = "TRozKierowca".ToUpper Then
                Dim id As String = ""
                Dim imie As String = ""
                Dim nazwisko As String = ""
                Dim data As String = ""
                Dim Typ_Dnia As DniPracy_Class.DzienPracy._Typ_DniaPracy = DniPracy_Class.DzienPracy._Typ_DniaPracy.Praca
                Dim odbiorNadgodzin As String = ""
                Dim godzina_od As String = ""
                Dim godzina_do As String = ""

                For Each subxmlItem As Xml.XmlElement In xmlPracownik
                  Select Case subxmlItem.Name.ToUpper
                    Case "id".ToUpper
                      id = subxmlItem.InnerText.Trim
                    Case "imie".ToUpper
                      imie = subxmlItem.InnerText.Trim
                    Case "imie2".ToUpper

                    Case "nazwisko".ToUpper
                      nazwisko = subxmlItem.InnerText.Trim
                    Case "TRozKalendarz".ToUpper
                      Dim pDzienKalendarz As DniPracy_Class.DzienPracy = Nothing
                      Dim pZaczacOd As Date = Nothing
                      For Each subxmlKalendarz As Xml.XmlElement In subxmlItem
                        Select Case subxmlKalendarz.Name.ToUpper
                          Case "TRozKalDzien".ToUpper
                            For Each subxmlKalDzien As Xml.XmlElement In subxmlKalendarz
                              Select Case subxmlKalDzien.Name.ToUpper
                                Case "data".ToUpper
                                  data = subxmlKalDzien.InnerText.Trim
                                Case "typ_dnia".ToUpper
                                  For Each subxmlTyp_Dnia As Xml.XmlElement In subxmlKalDzien
                                    Select Case subxmlTyp_Dnia.Name.ToUpper
                                      Case "symbol".ToUpper
                                        Select Case subxmlTyp_Dnia.InnerText.Trim.ToUpper
                                          Case "P".ToUpper
                                            Typ_Dnia = DniPracy_Class.DzienPracy._Typ_DniaPracy.Praca
                                            odbiorNadgodzin = ""
                                          Case "W".ToUpper
                                            Typ_Dnia = DniPracy_Class.DzienPracy._Typ_DniaPracy.Wolne
                                            odbiorNadgodzin = ""
                                          Case "S".ToUpper
                                            Typ_Dnia = DniPracy_Class.DzienPracy._Typ_DniaPracy.Swięto
                                            odbiorNadgodzin = ""
                                          Case Else
                                            Typ_Dnia = DniPracy_Class.DzienPracy._Typ_DniaPracy.Praca
                                            odbiorNadgodzin = ""
                                        End Select
                                    End Select
                                  Next
                                Case "godz_od".ToUpper
                                  godzina_od = subxmlKalDzien.InnerText.Trim
                                  ' pZaczacOd starts each day at its godz_od and then moves to
                                  ' each zone's end, which chains the zones when
                                  ' NastepnaStrefaOdKoncaPoprzedniej is set.
                                  pZaczacOd = subxmlKalDzien.InnerText.Trim
                                Case "godz_do".ToUpper
                                  godzina_do = subxmlKalDzien.InnerText.Trim
                                Case Else
                                  ' Each zone element named in the setting becomes one record, and
                                  ' its text gives the zone's length in minutes.
                                  If AktywneNazwyStref.Contains(subxmlKalDzien.Name.Trim.ToUpper) Then
                                    pDzienKalendarz = Nothing
                                    With pDzienKalendarz
                                      .PracID = CInt(id)
                                      .Prac_Imie = imie
                                      .Prac_Nazwisko = nazwisko
                                      .Data = CDate(data)
                                      .Typ_DniaPracy = Typ_Dnia
                                      .OdbiorNadgodzin = odbiorNadgodzin

                                      If Uzywaj_GodzinyWPliku Then
                                        .GodzinaOd = godzina_od
                                        .GodzinaDo = godzina_do
                                      Else
                                        If NastepnaStrefaOdKoncaPoprzedniej Then
                                          If Not IsNothing(pZaczacOd) Then
                                            .GodzinaOd = pZaczacOd
                                          Else
                                            .GodzinaOd = godzina_od
                                          End If
                                        Else
                                          .GodzinaOd = godzina_od
                                        End If
                                        ' For example, godz_od 06:00 with zones of 240 and 120
                                        ' minutes: chained, they cover 06:00–10:00 and
                                        ' 10:00–12:00; unchained, they cover 06:00–10:00 and
                                        ' 06:00–08:00.
                                        .GodzinaDo = CDate(.GodzinaOd).AddMinutes(subxmlKalDzien.InnerText.Trim.ToUpper)
                                      End If
                                      pZaczacOd = .GodzinaDo
                                      .StrefaPracy = subxmlKalDzien.Name.ToUpper

                                      ' If an error is raised partway through, records already
                                      ' added stay in pDniPracy, the walk stops and the decoding
                                      ' message is shown.
                                      pDniPracy.DniPracy_AddNew(pDzienKalendarz)
                                    End With
                                  End If
                              End Select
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
        ' Errors while walking the elements end up here, for example an id that CInt cannot
        ' convert or a data value CDate cannot read.
        Call JK_Komunikat(_Tlo.Pytanie, _Ikona.Błąd, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
      End Try

    Catch ex As Exception
      ' Reached when LoadXml rejects the text, before any record has been added.
      Call JK_Komunikat(_Tlo.Pytanie, _Ikona.Błąd, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
    End Try
  End Sub
End Class
