' Imports payroll attributes from the file chosen in OpenFileDialog1 into the form's
' pAtrybutyPlacowe collection, which each import replaces with a new, empty one before reading.
' The TSR import loads the Dodatki sheet of an Excel workbook through the ACE OLEDB provider. Each
' non-descriptive, non-empty cell becomes one attribute for the row's driver, valid from the first
' to the last day of a month. The SuperTacho import reads a semicolon-split text file whose header
' row names the attributes. Both skip zero values unless their registry flag is "TAK", and both
' report errors in the window instead of throwing them.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Net.Mail
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.CloseButton

Imports ICDNBase
Imports ICDNHeal
Imports ICDNPrac
Imports ICDNPlcfg
Imports ICDNWypb
Imports JK_Bibliotekax_4

Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Funkcje_IO
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_Komunikat

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Public Sub import_TSR_atrybuty()
        ' Registry values are compared after Trim and ToUpper, so "tak" or " Tak " also switch an
        ' option on, and any other text leaves it off.
        Dim _Zaokraglaj_Wartosci As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Zaokrąglaj wartości (atrybutów i dodatków) do dwóch miejsc po przecinku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
        Dim _Importuj_Zerowe_Skladniki_Plac As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Importuj zerowe składniki płacowe (TSR)", False).ToString.Trim.ToUpper = "TAK")

        ' The collection is replaced before anything is read, so a failed or cancelled import
        ' leaves it empty rather than holding the previous file's attributes.
        pAtrybutyPlacowe = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class
        Dim _lAtrybutPlacowy As JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy
        Dim _Typ_Pliku_Do_Import As String = ""

        ' The type comes only from the start of the file name. A name with none of the three
        ' prefixes keeps an empty type and is treated like R-ZRRZ and R-RES, so the user is asked
        ' for the month.
        If (Mid(OpenFileDialog1.SafeFileName, 1, Len("R-ZW")) = "R-ZW") Then '------------------------------------------------------------ R-ZW
            _Typ_Pliku_Do_Import = "Plik R-ZW"
        ElseIf (Mid(OpenFileDialog1.SafeFileName, 1, Len("R-ZRRZ")) = "R-ZRRZ") Then  '--------------------------------------------------- R-ZRRZ
            _Typ_Pliku_Do_Import = "Plik R-ZRRZ"  'Plik do importu dodatków ....
        ElseIf (Mid(OpenFileDialog1.SafeFileName, 1, Len("R-RES")) = "R-RES") Then  '-------------------------------------------------------- R-RES
            _Typ_Pliku_Do_Import = "Plik R-RES"    'Plik do importu zerwości ....
        End If

        Dim _Zapytanie_XLS As String = ""

        Try
            'Musimy pobrać wszystkie dane i to szybko i dopiero potem analizować 
            Dim _ConnectionString_XLS As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1"";"
            ' Every branch builds the same query over the Dodatki sheet, and in the demo version
            ' TOP 10 limits it to ten rows. HDR=Yes takes the first sheet row as column names, and
            ' IMEX=1 returns mixed columns as text, which is why cell values are later checked for
            ' Double.
            _Zapytanie_XLS = " * "
            If (_Typ_Pliku_Do_Import = "Plik R-ZW") Then '------------------------------------------------------------------ R-ZW
                _Zapytanie_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & _Zapytanie_XLS & "    FROM [Dodatki$] "
            ElseIf (_Typ_Pliku_Do_Import = "Plik R-ZRRZ") Then '-------------------------------------------------------------- R-ZRRZ
                _Zapytanie_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & _Zapytanie_XLS & "    FROM [Dodatki$] "
            ElseIf (_Typ_Pliku_Do_Import = "Plik R-RES") Then '--------------------------------------------------------------- R-RES
                _Zapytanie_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & _Zapytanie_XLS & "    FROM [Dodatki$] "
            Else
                _Zapytanie_XLS = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & _Zapytanie_XLS & "    FROM [Dodatki$] "
            End If

            Dim _DataTable_XLS As DataTable = New DataTable
            Dim _OleDbConnection_XLS As System.Data.OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection(_ConnectionString_XLS)
            _OleDbConnection_XLS.Open()
            Dim _OleDbCommand_XLS As New System.Data.OleDb.OleDbCommand(_Zapytanie_XLS, _OleDbConnection_XLS)
            Dim _OleDbDataAdapter_XLS As New System.Data.OleDb.OleDbDataAdapter(_OleDbCommand_XLS)

            ' The whole sheet is loaded into memory first. Finally releases the connection even
            ' when Fill fails, and that failure then reaches the outer handler as a structure
            ' error.
            Try
                _OleDbDataAdapter_XLS.Fill(_DataTable_XLS)
            Finally
                _OleDbDataAdapter_XLS.Dispose()
                _OleDbCommand_XLS.Dispose()
                _OleDbConnection_XLS.Close()
                _OleDbConnection_XLS.Dispose()
            End Try


            Try
                'Wyszukujemy potrzebne dane w wierszach
                Dim _Data_Wyplaty_OD As DateTime = Now
                Dim _Data_Wyplaty_DO As DateTime = Now
                Dim _Miesiac As DateTime

                ' R-ZW rows carry their own month, so only the other types ask once for a single
                ' month that is used for every row.
                If (_Typ_Pliku_Do_Import <> "Plik R-ZW") Then '-------------------------------------------------------------- NOT R-ZW
                    Dim _frm As New JK_Bibliotekax_4.JK_Form_Wprowadz
                    _frm.Text = "Podaj datę dla dodatków"
                    _frm.Label.Text = "Wprowadź rok i miesiąć (rrrr-mm)"
                    _frm.TextBox.Text = Format(Year(Now), "0000") & "-" & Format(Month(Now), "00")
                    If (_frm.ShowDialog(Me) = DialogResult.OK) Then
                        ' The month is typed as rrrr-mm and becomes the first day of that month. A
                        ' cancelled dialog stops the import with nothing read.
                        _Data_Wyplaty_OD = _frm.TextBox.Text.Split("-")(0) & "-" & _frm.TextBox.Text.Split("-")(1) & "-01"
                        ' The last day is found by moving one month past the first day and back
                        ' one day, so a 30-day month lands on day 30. The result is parsed from
                        ' the joined text.
                        _Data_Wyplaty_DO = (_frm.TextBox.Text.Split("-")(0) & "-" & _frm.TextBox.Text.Split("-")(1) & "-" & Format(_Data_Wyplaty_OD.AddMonths(+1).AddDays(-1).Day, "00"))
                    Else
                        Exit Sub
                    End If
                End If

                For Each _DataRow_XLS As DataRow In _DataTable_XLS.Rows

                    If (_Typ_Pliku_Do_Import = "Plik R-ZW") Then '---------------------------------------------------------- R-ZW
                        _Miesiac = JK_Data_Parse(_DataRow_XLS("Miesiąc") & "", "").Value '"Miesiąc" zawiera datę w której jest Zwolnienie, Wypadek, 
                        ' The end date must be computed after this line, since it takes its day
                        ' count from the first day just set.
                        _Data_Wyplaty_OD = Format(Year(_Miesiac), "0000") & "-" & Format(Month(_Miesiac), "00") & "-" & "01"
                        _Data_Wyplaty_DO = (Format(Year(_Miesiac), "0000") & "-" & Format(Month(_Miesiac), "00") & "-" & Format(_Data_Wyplaty_OD.AddMonths(+1).AddDays(-1).Day, "00"))
                    ElseIf (_Typ_Pliku_Do_Import = "Plik R-ZRRZ") Then '---------------------------------------------------- R-ZRRZ
                    Else
                        'Dane na stałe ..
                    End If

                    ' Every column is a candidate attribute except the listed descriptive ones.
                    ' Select Case True runs the first case that holds, and names are compared in
                    ' upper case. Those columns therefore fall into empty cases and are skipped
                    ' whatever their letter case.
                    For Each _DataColumn As DataColumn In _DataTable_XLS.Columns
                        Select Case True
                            Case _DataColumn.ColumnName.ToUpper = "Nazwa kierowcy".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Miesiąc".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Typ umowy".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Typ".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Nazwa".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Ilość".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Stawka".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Waluta".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Kurs".ToUpper
                            Case _DataColumn.ColumnName.ToUpper = "Data kursu".ToUpper
                            Case IsDBNull(_DataRow_XLS(_DataColumn.ColumnName))
                                ' An empty cell holds no value, so it adds no attribute.
                            Case Else
                                ' The column header serves as both the attribute's name and its
                                ' description. The whole driver name goes into the surname, with
                                ' an empty first name.
                                _lAtrybutPlacowy = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy
                                _lAtrybutPlacowy.Prac_Nazwisko = _DataRow_XLS("Nazwa kierowcy") & ""
                                _lAtrybutPlacowy.Prac_Imie = ""
                                _lAtrybutPlacowy.Wyplacaj_DataOd = _Data_Wyplaty_OD
                                _lAtrybutPlacowy.Wyplacaj_DataDo = _Data_Wyplaty_DO
                                ' Numeric cells are used as they are. For text cells, the period
                                ' is replaced by a comma before CDbl, which then parses the text
                                ' with the current culture.
                                If (TypeOf _DataRow_XLS(_DataColumn.ColumnName) Is Double) Then
                                    ' With rounding on, AwayFromZero moves a midpoint away from
                                    ' zero, so 0.125 becomes 0.13 and -0.125 becomes -0.13.
                                    ' Default banker's rounding would give 0.12 instead.
                                    _lAtrybutPlacowy.Wartosc = IIf(_Zaokraglaj_Wartosci = True, Math.Round(_DataRow_XLS(_DataColumn.ColumnName), 2, MidpointRounding.AwayFromZero), _DataRow_XLS(_DataColumn.ColumnName))
                                Else
                                    _lAtrybutPlacowy.Wartosc = IIf(_Zaokraglaj_Wartosci = True, Math.Round(CDbl(_DataRow_XLS(_DataColumn.ColumnName).Replace(".", ",")), 2, MidpointRounding.AwayFromZero), CDbl(_DataRow_XLS(_DataColumn.ColumnName).Replace(".", ",")))
                                End If
                                _lAtrybutPlacowy.Atrybut_Nazwa = _DataColumn.ColumnName
                                _lAtrybutPlacowy.Atrybut_Opis = _DataColumn.ColumnName
                                ' Non-zero values are always added, while zeros are added only
                                ' when the registry flag is "TAK". And binds tighter than Or.
                                If (_Importuj_Zerowe_Skladniki_Plac = True And _lAtrybutPlacowy.Wartosc = 0) Or _lAtrybutPlacowy.Wartosc <> 0 Then
                                    pAtrybutyPlacowe.AtrybutyPlacowe_AddNew(_lAtrybutPlacowy)
                                End If
                        End Select
                    Next

                Next

            Catch ex As Exception
                ' A failure on any row ends the whole loop, and attributes already added from
                ' earlier rows stay in the collection.
                JK_Komunikat(_Tlo.Szare_Z_Linia, _Ikona.Error_Komunikat, _
                                                    "Błąd dekodowania danych pliku XLS", ex.Message)
            End Try


        Catch ex As Exception
            ' Reached when the workbook cannot be opened or queried, for example when it has no
            ' Dodatki sheet.
            JK_Komunikat(_Tlo.Szare_Z_Linia, _Ikona.Error_Komunikat, "Błąd struktury XLS", "Błąd struktury XLS " & ex.Message)
        End Try

    End Sub


    Public Sub import_SuperTacho_atrybuty()
        'SuperTacho..
        'Kodowanie Windows-1250, CRLF, separator "Tab".
        'Id-kasta;Nazwisko;Imię;MM.RRRR ;ZaliczDniNiewyk_(Ubezp) ; => Tutaj alfanumeryczna nazwa (bez polskich znaków !) atrybutu ...
        ' The file is read as Windows-1250.
        Dim _Kodowanie_Tekstu As System.Text.Encoding = System.Text.Encoding.GetEncoding("Windows-1250")

        pAtrybutyPlacowe = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class

        Dim _StreamReader_In_Txt As StreamReader = New StreamReader(OpenFileDialog1.FileName, _Kodowanie_Tekstu)

        Dim _Linia_Tekstu As String = _StreamReader_In_Txt.ReadLine
        ' An empty file has no header: nothing to read.
        If IsNothing(_Linia_Tekstu) Then _StreamReader_In_Txt.Close() : Exit Sub

        Dim _lAtrybutPlacowy As JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy
        Dim _Prac_Nazwisko_Imie As String = ""
        Dim _Wyplacaj_Data_Od As DateTime
        Dim _Wyplacaj_Data_Do As DateTime

        'pierwsza linia zawiera Id-kasta;Nazwisko i Imie ..
        'I-> MM.RRRR jako zakres ..
        'Pobieramy nazwy atrybutow ..
        'Wszystko inne to wartosci dla atrybutu ..

        Dim _Ile_Atrybutow As Integer = _Linia_Tekstu.Split(";").Length - 2
        Dim _Nazwy_Atrybutow(-1) As String
        ' The first two header fields are the person and the period, and every later field names
        ' an attribute. A four-field header therefore gives two attributes, named by fields 2 and
        ' 3. The array gets one slot more than the header has fields, so CopyTo always fits.
        ReDim _Nazwy_Atrybutow(_Ile_Atrybutow + 2)
        _Linia_Tekstu.Split(";").CopyTo(_Nazwy_Atrybutow, 0)

        ' Same zero rule as the TSR import, but read from its own registry key.
        Dim _Importuj_Zerowe_Atrybuty As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Importuj zerowe atrybuty płacowe (ST) <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")

        Dim _Wartość_Atrybutu As Double = 0
        ' The line is read at the top of each pass, so the header is not processed again. At the
        ' end of the file the read gives Nothing, which skips the body and ends the loop.
        Do While (IsNothing(_Linia_Tekstu) = False)
            _Linia_Tekstu = _StreamReader_In_Txt.ReadLine

            If (IsNothing(_Linia_Tekstu) = False) Then
                Try
                    Dim _lWartosci_Atrybutow() As String = _Linia_Tekstu.Split(";")
                    ' Field 0 is taken whole as the name and is not split into a first name.
                    _Prac_Nazwisko_Imie = _lWartosci_Atrybutow(0).Trim

                    ' The period field is split on ".". A two-character first part is read as
                    ' MM.RRRR and reordered to year-month, and anything else is read as RRRR.MM.
                    ' Both give the first day of that month.
                    If (_lWartosci_Atrybutow(1).Trim.Split(".")(0).Length = 2) Then
                        _Wyplacaj_Data_Od = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(_lWartosci_Atrybutow(1).Trim.Split(".")(1) & "-" & _lWartosci_Atrybutow(1).Trim.Split(".")(0) & "-" & "01", "").Value
                    Else
                        _Wyplacaj_Data_Od = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(_lWartosci_Atrybutow(1).Trim.Split(".")(0) & "-" & _lWartosci_Atrybutow(1).Trim.Split(".")(1) & "-" & "01", "").Value
                    End If

                    ' DaysInMonth is written into the custom format as literal digits. For a
                    ' 31-day month the pattern is yyyy-MM-31, so the result is the month's last
                    ' day.
                    _Wyplacaj_Data_Do = Format(_Wyplacaj_Data_Od, "yyyy-MM-" & Format(DateTime.DaysInMonth(Year(_Wyplacaj_Data_Od), Month(_Wyplacaj_Data_Od)), "00"))

                    ' Values are matched to names by position. A data line with fewer fields than
                    ' the header raises an index error, and extra fields beyond the header are
                    ' ignored. CType parses the text with the current culture, and non-numeric
                    ' text throws.
                    For _Index_Atrybutu As Integer = 0 To _Ile_Atrybutow - 1
                        _Wartość_Atrybutu = CType(_lWartosci_Atrybutow(_Index_Atrybutu + 2).Trim, Double)

                        If (_Importuj_Zerowe_Atrybuty = True And _Wartość_Atrybutu = 0) Or _Wartość_Atrybutu <> 0 Then
                            _lAtrybutPlacowy = New JK_Bibliotekax_4.JK_Struktury.AtrybutyPlacowe_Class.AtrybutPlacowy

                            _lAtrybutPlacowy.Prac_Nazwisko = _Prac_Nazwisko_Imie
                            _lAtrybutPlacowy.Wyplacaj_DataOd = _Wyplacaj_Data_Od
                            _lAtrybutPlacowy.Wyplacaj_DataDo = _Wyplacaj_Data_Do

                            _lAtrybutPlacowy.Atrybut_Nazwa = _Nazwy_Atrybutow(_Index_Atrybutu + 2)
                            _lAtrybutPlacowy.Atrybut_Opis = _Nazwy_Atrybutow(_Index_Atrybutu + 2)
                            _lAtrybutPlacowy.Wartosc = _Wartość_Atrybutu
                            pAtrybutyPlacowe.AtrybutyPlacowe_AddNew(_lAtrybutPlacowy)
                        End If
                    Next

                Catch ex As Exception
                    ' Errors are handled per line: the label shows the message and the line, and
                    ' the loop continues with the next line. Attributes added from the failed line
                    ' before the error remain, and each error replaces the previous label text.
                    Label_Ostatnio.Text = "Błąd! => " & ex.Message & vbNewLine & _Linia_Tekstu
                End Try
            End If

        Loop

        _StreamReader_In_Txt.Close()

    End Sub

End Class
