''' <summary>
''' Value mappings (a value from a file => a value of the payroll system) kept in the company database in JK_Mapowania
''' (one row per format, application, symbol and company) and JK_Mapowania_Elem (the pairs).
''' </summary>
Public Module Module_Mapowanie

    ''' <summary>
    ''' Checks that JK_Mapowania and JK_Mapowania_Elem exist in the company database; creates the missing ones when
    ''' Utworz is True. Pokaz shows an error. True when both exist.
    ''' </summary>
    Public Function JK_Mapowanie_Sprawdz_Tabele(Pokaz As Boolean, Utworz As Boolean) As Boolean
        ' Each table name maps to the DDL that creates it. The tables are checked in this order.
        Dim Tabele As New Dictionary(Of String, String) From {
            {"JK_Mapowania", "CREATE TABLE JK_Mapowania (JK_Mapowania_ID int IDENTITY(1,1) PRIMARY KEY, JK_Mapowania_Format nvarchar(50), JK_Mapowania_Aplikacja nvarchar(100), JK_Mapowania_Symbol nvarchar(100), JK_Mapowania_Akronim_Bazy nvarchar(50))"},
            {"JK_Mapowania_Elem", "CREATE TABLE JK_Mapowania_Elem (JK_Mapowania_Elem_ID int IDENTITY(1,1) PRIMARY KEY, JK_MapowaniaID int, JK_Mapowania_WartoscLewa nvarchar(255), JK_Mapowania_WartoscPrawa nvarchar(255))"}}
        Try
            For Each Tabela In Tabele
                Dim Jest As Integer
                ' Both sides are uppercased so the name is matched without case. The lookup runs
                ' in the database of Connection_Baza, which must already be open.
                Using Polecenie As New SqlCommand("SELECT count(*) FROM INFORMATION_SCHEMA.TABLES WHERE upper(TABLE_NAME) = upper(@t)", Connection_Baza)
                    Polecenie.Parameters.AddWithValue("@t", Tabela.Key)
                    Jest = CInt(Polecenie.ExecuteScalar())
                End Using
                If Jest = 0 Then
                    ' Without Utworz, the first missing table returns False. A table already
                    ' created earlier in the loop stays.
                    If Not Utworz Then Return False
                    Using Polecenie As New SqlCommand(Tabela.Value, Connection_Baza)
                        Polecenie.ExecuteNonQuery()
                    End Using
                End If
            Next
            Return True
        Catch ex As Exception
            ' Any SQL error stores its message and returns False. The dialog is shown only when
            ' Pokaz is set.
            JK_Module1._Bledy_Ostatni_Komunikat = ex.Message
            If Pokaz Then Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Tabele mapowań", ex.Message)
            Return False
        End Try
    End Function

End Module

''' <summary>
''' Mapping dialog. DGV_Kolumny: one row per file value (column DGV_Lewe_Gora_Wartosc) with the payroll value chosen for
''' it (column DGV_Lewe_Gora_Mapowanie); DGV_Lewe_Dol: the payroll values to choose from (column DGV_Lewe_Dol_Wartosc).
''' Przypisz (button or double click), Usuń, Zapisz (saves and closes with OK), Anuluj.
''' </summary>
Public Class JK_Form_Mapowanie_slim
    Inherits Form

    ''' <summary>
    ''' These three fields, together with the program's assembly name, form the key of one
    ''' JK_Mapowania row. They must be set before the form loads.
    ''' </summary>
    Public Mapowania_Akronim_Bazy As String = ""
    Public Mapowania_Format As String = ""
    Public Mapowania_Symbol As String = ""
    ''' <summary>
    ''' OnLoad reads these lists, so they must be filled before the form is shown.
    ''' </summary>
    Public Wartosci_Gora As New List(Of String)
    Public Wartosci_Dol As New List(Of String)

    Public DGV_Kolumny As New DataGridView
    Public DGV_Lewe_Dol As New DataGridView
    Public Label_Opis As New Label
    Public WithEvents Button_Przypisz As New Button
    Public WithEvents Button_Usun As New Button
    Public WithEvents Button_Zapisz As New Button
    Public WithEvents Button_Anuluj As New Button

    Public Sub New()
        Text = "Mapowanie wartości"
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(700, 560)
        MinimumSize = New Size(500, 400)

        Label_Opis.Text = "Zaznacz wartość z pliku, a potem kliknij dwukrotnie wartość z listy poniżej (lub przycisk Przypisz)."
        Label_Opis.SetBounds(12, 8, 560, 20)
        Label_Opis.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        Przygotuj_Siatke(DGV_Kolumny, 12, 32, 560, 290)
        DGV_Kolumny.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        DGV_Kolumny.Columns.Add("DGV_Lewe_Gora_Wartosc", "Wartości z pliku")
        DGV_Kolumny.Columns.Add("DGV_Lewe_Gora_Mapowanie", "Przypisana wartość")

        Przygotuj_Siatke(DGV_Lewe_Dol, 12, 332, 560, 216)
        DGV_Lewe_Dol.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DGV_Lewe_Dol.Columns.Add("DGV_Lewe_Dol_Wartosc", "Wartości do wyboru")

        Dim Y As Integer = 32
        ' The buttons stack from y 32 down: Przypisz at 32, Usuń at 68, Zapisz at 138 (after a 70
        ' gap) and Anuluj at 174.
        For Each Para In {Tuple.Create(Button_Przypisz, "Przypisz"), Tuple.Create(Button_Usun, "Usuń"),
                          Tuple.Create(Button_Zapisz, "Zapisz"), Tuple.Create(Button_Anuluj, "Anuluj")}
            Para.Item1.Text = Para.Item2
            Para.Item1.SetBounds(584, Y, 104, 28)
            Para.Item1.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Y += If(Para.Item1 Is Button_Usun, 70, 36)
        Next
        ' Anuluj closes with Cancel and saves nothing. Zapisz has no DialogResult of its own, so
        ' it closes the form only through Button_Zapisz_Click.
        Button_Anuluj.DialogResult = DialogResult.Cancel
        CancelButton = Button_Anuluj

        Controls.AddRange(New Control() {Label_Opis, DGV_Kolumny, DGV_Lewe_Dol, Button_Przypisz, Button_Usun, Button_Zapisz, Button_Anuluj})
        ' A double click in the lower grid runs the same handler as the Przypisz button, through
        ' VB's relaxed delegate conversion.
        AddHandler DGV_Lewe_Dol.CellDoubleClick, AddressOf Button_Przypisz_Click
    End Sub

    Private Sub Przygotuj_Siatke(Siatka As DataGridView, X As Integer, Y As Integer, Szer As Integer, Wys As Integer)
        Siatka.SetBounds(X, Y, Szer, Wys)
        Siatka.AllowUserToAddRows = False
        Siatka.AllowUserToDeleteRows = False
        ' The grids are read-only, so the mapping column changes only through Przypisz and Usun.
        Siatka.ReadOnly = True
        Siatka.RowHeadersVisible = False
        Siatka.MultiSelect = False
        Siatka.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Siatka.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Siatka.BackgroundColor = Color.White
    End Sub

    ''' <summary>The running program's assembly name, the one its reading filters by (My.Application.Info.AssemblyName).</summary>
    Private Function Aplikacja() As String
        ' This name is stored in JK_Mapowania_Aplikacja, so each program keeps its own mappings
        ' under the same format and symbol.
        Return Reflection.Assembly.GetEntryAssembly().GetName().Name
    End Function

    Private Sub Dodaj_Parametry(Polecenie As SqlCommand)
        ' A Nothing key field becomes "", so the = comparisons in Warunek_Klucza can still match
        ' the stored row; a NULL would never match.
        Polecenie.Parameters.AddWithValue("@f", If(Mapowania_Format, ""))
        Polecenie.Parameters.AddWithValue("@a", Aplikacja())
        Polecenie.Parameters.AddWithValue("@s", If(Mapowania_Symbol, ""))
        Polecenie.Parameters.AddWithValue("@b", If(Mapowania_Akronim_Bazy, ""))
    End Sub

    ''' <summary>
    ''' The spaces at both ends keep the text apart from the "WHERE" and "ORDER BY" it is joined
    ''' between.
    ''' </summary>
    Private Const Warunek_Klucza As String = " JK_Mapowania_Format = @f AND JK_Mapowania_Aplikacja = @a AND JK_Mapowania_Symbol = @s AND JK_Mapowania_Akronim_Bazy = @b "

    ''' <summary>Fills both grids and shows the saved mappings (saved file values not in Wartosci_Gora get rows too).</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Clearing first keeps a repeated load from adding rows twice.
        DGV_Kolumny.Rows.Clear()
        DGV_Lewe_Dol.Rows.Clear()
        For Each Wartosc As String In Wartosci_Gora
            DGV_Kolumny.Rows.Add(Wartosc, "")
        Next
        For Each Wartosc As String In Wartosci_Dol
            DGV_Lewe_Dol.Rows.Add(Wartosc)
        Next
        Try
            ' Replacing " JK_" with " m.JK_" ties each key column to the header table in the join;
            ' the @ parameters are untouched. Ordering by element ID returns pairs in the order
            ' they were saved.
            Using Polecenie As New SqlCommand("SELECT e.JK_Mapowania_WartoscLewa, e.JK_Mapowania_WartoscPrawa FROM JK_Mapowania m " &
                    "INNER JOIN JK_Mapowania_Elem e ON e.JK_MapowaniaID = m.JK_Mapowania_ID WHERE" & Warunek_Klucza.Replace(" JK_", " m.JK_") &
                    "ORDER BY e.JK_Mapowania_Elem_ID", Connection_Baza)
                Dodaj_Parametry(Polecenie)
                Using Czytnik As SqlDataReader = Polecenie.ExecuteReader()
                    While Czytnik.Read()
                        Dim Lewa As String = Czytnik(0).ToString
                        Dim Wiersz As DataGridViewRow = Znajdz_Wiersz(Lewa)
                        ' A saved file value that is no longer in Wartosci_Gora gets its own row,
                        ' so the next save keeps it. Rows.Add returns the new row's index.
                        If Wiersz Is Nothing Then Wiersz = DGV_Kolumny.Rows(DGV_Kolumny.Rows.Add(Lewa, ""))
                        Wiersz.Cells(1).Value = Czytnik(1).ToString
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' On a read failure the grids keep the plain values, with nothing assigned.
            Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Mapowania", "Nie udało się odczytać zapisanych mapowań:" & vbCrLf & ex.Message, Wlasciciel:=Me)
        End Try
    End Sub

    ''' <summary>The DGV_Kolumny row of a file value (compared without case), Nothing when none.</summary>
    Public Function Znajdz_Wiersz(Wartosc_Gora As String) As DataGridViewRow
        For Each Wiersz As DataGridViewRow In DGV_Kolumny.Rows
            ' The first matching row wins, so with two saved pairs for one file value the later
            ' pair overwrites the earlier one on load.
            If String.Equals(CStr(Wiersz.Cells(0).Value), Wartosc_Gora, StringComparison.OrdinalIgnoreCase) Then Return Wiersz
        Next
        Return Nothing
    End Function

    ''' <summary>Sets Wartosc_Dol as the payroll value of the file value Wartosc_Gora.</summary>
    Public Sub Przypisz(Wartosc_Gora As String, Wartosc_Dol As String)
        Dim Wiersz As DataGridViewRow = Znajdz_Wiersz(Wartosc_Gora)
        ' An unknown file value is ignored without an error.
        If Wiersz IsNot Nothing Then Wiersz.Cells(1).Value = Wartosc_Dol
    End Sub

    ''' <summary>Clears the payroll value of the file value Wartosc_Gora.</summary>
    Public Sub Usun(Wartosc_Gora As String)
        ' An empty value counts as unassigned, and Zapisz_Mapowania writes no pair for it.
        Przypisz(Wartosc_Gora, "")
    End Sub

    Private Sub Button_Przypisz_Click(sender As Object, e As EventArgs) Handles Button_Przypisz.Click
        ' Both a file value and a payroll value must be selected, otherwise nothing happens.
        If DGV_Kolumny.CurrentRow Is Nothing OrElse DGV_Lewe_Dol.CurrentRow Is Nothing Then Exit Sub
        Przypisz(CStr(DGV_Kolumny.CurrentRow.Cells(0).Value), CStr(DGV_Lewe_Dol.CurrentRow.Cells(0).Value))
    End Sub

    Private Sub Button_Usun_Click(sender As Object, e As EventArgs) Handles Button_Usun.Click
        If DGV_Kolumny.CurrentRow IsNot Nothing Then Usun(CStr(DGV_Kolumny.CurrentRow.Cells(0).Value))
    End Sub

    ''' <summary>
    ''' Saves the grid: finds or inserts the JK_Mapowania row of this format / application / symbol / company, replaces its
    ''' JK_Mapowania_Elem rows with one per file value that has a payroll value. True when saved.
    ''' </summary>
    Public Function Zapisz_Mapowania() As Boolean
        Try
            DGV_Kolumny.EndEdit()
            Dim Id As Object
            ' With several rows for one key, ORDER BY makes the save reuse the lowest ID.
            Using Polecenie As New SqlCommand("SELECT JK_Mapowania_ID FROM JK_Mapowania WHERE" & Warunek_Klucza & "ORDER BY JK_Mapowania_ID", Connection_Baza)
                Dodaj_Parametry(Polecenie)
                Id = Polecenie.ExecuteScalar()
            End Using
            ' ExecuteScalar gives Nothing when no row matches, so a new header row is inserted.
            If Id Is Nothing OrElse IsDBNull(Id) Then
                Using Polecenie As New SqlCommand("INSERT INTO JK_Mapowania (JK_Mapowania_Format, JK_Mapowania_Aplikacja, JK_Mapowania_Symbol, JK_Mapowania_Akronim_Bazy) " &
                                                  "OUTPUT INSERTED.JK_Mapowania_ID VALUES (@f, @a, @s, @b)", Connection_Baza)
                    Dodaj_Parametry(Polecenie)
                    Id = Polecenie.ExecuteScalar()
                End Using
            End If
            ' All old pairs of this header are deleted, and the rows below write the grid's pairs
            ' in their place.
            Using Polecenie As New SqlCommand("DELETE FROM JK_Mapowania_Elem WHERE JK_MapowaniaID = @id", Connection_Baza)
                Polecenie.Parameters.AddWithValue("@id", CInt(Id))
                Polecenie.ExecuteNonQuery()
            End Using
            For Each Wiersz As DataGridViewRow In DGV_Kolumny.Rows
                ' A Nothing cell is read as "" and skipped, so only assigned rows are stored.
                Dim Prawa As String = If(Wiersz.Cells(1).Value, "").ToString
                If Prawa = "" Then Continue For
                Using Polecenie As New SqlCommand("INSERT INTO JK_Mapowania_Elem (JK_MapowaniaID, JK_Mapowania_WartoscLewa, JK_Mapowania_WartoscPrawa) VALUES (@id, @l, @p)", Connection_Baza)
                    Polecenie.Parameters.AddWithValue("@id", CInt(Id))
                    Polecenie.Parameters.AddWithValue("@l", If(Wiersz.Cells(0).Value, "").ToString)
                    Polecenie.Parameters.AddWithValue("@p", Prawa)
                    Polecenie.ExecuteNonQuery()
                End Using
            Next
            Return True
        Catch ex As Exception
            JK_Module1._Bledy_Ostatni_Komunikat = ex.Message
            ' The error is stored and shown with this form as owner. The form stays open because
            ' False is returned.
            Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "Mapowania", "Nie udało się zapisać mapowań:" & vbCrLf & ex.Message, Wlasciciel:=Me)
            Return False
        End Try
    End Function

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' Only a successful save closes the form with OK; after a failure the user can retry or
        ' press Anuluj.
        If Zapisz_Mapowania() Then DialogResult = DialogResult.OK
    End Sub

End Class
