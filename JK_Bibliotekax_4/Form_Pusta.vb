''' <summary>
''' Base form of the author's programs: a top strip with the company selector TSCB_Wielofirmowosc and the "Opcje"
''' button (shows / hides the options panel _Form_Opcje), a bottom status strip SS_Dolny (TSL_Status,
''' TS_ProgressBar) and the program's extra parameters MyApp_Par_Dodatkowe.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public TS_Gorny As New ToolStrip
    Public TSL_Firma As New ToolStripLabel("Firma:")
    Public TSCB_Wielofirmowosc As New ToolStripComboBox
    ''' <summary>
    ''' WithEvents is what lets TSB_Opcje_Click attach to this button through its Handles clause.
    ''' </summary>
    Public WithEvents TSB_Opcje As New ToolStripButton("Opcje")
    Public SS_Dolny As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel
    Public TS_ProgressBar As New ToolStripProgressBar
    ''' <summary>
    ''' The options panel is a UserControl placed inside this form rather than a separate window.
    ''' Nothing here sets its Location, so it stays at (0,0), and Pokaz_Opcje sizes it from there.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Form_Opcje
    ''' <summary>
    ''' The same instance is handed to _Form_Opcje in the constructor. Parameters added later
    ''' through AddNew therefore show up the next time the panel is opened, because Wczytaj reads
    ''' Lista afresh each time.
    ''' </summary>
    Public ReadOnly MyApp_Par_Dodatkowe As New Parametry_Dodatkowe

    Public Sub New()
        SuspendLayout()
        ' Registers this form as the target of Module_JK_Tabele's status texts. When more than one
        ' Form_Pusta is built, the one built last receives Tabeal_STAT and Tabeal_Komunikaty.
        Module_JK_Tabele._Forma_Statusu = Me

        ' DropDownList lets the user only pick an existing item, so SelectedItem is always one of
        ' the added objects. AutoSize is turned off because Width only takes effect when it is
        ' False.
        TSCB_Wielofirmowosc.DropDownStyle = ComboBoxStyle.DropDownList
        TSCB_Wielofirmowosc.AutoSize = False
        TSCB_Wielofirmowosc.Width = 320
        TSCB_Wielofirmowosc.DropDownWidth = 420
        TSB_Opcje.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSB_Opcje.Alignment = ToolStripItemAlignment.Right
        TSB_Opcje.ToolTipText = "Opcje programu"
        TS_Gorny.Name = "TS_Gorny"
        TS_Gorny.Dock = DockStyle.Top
        TS_Gorny.GripStyle = ToolStripGripStyle.Hidden
        TS_Gorny.Items.AddRange(New ToolStripItem() {TSL_Firma, TSCB_Wielofirmowosc, TSB_Opcje})

        ' Spring makes the label take all the width the progress bar leaves free.
        TSL_Status.Spring = True
        SS_Dolny.Font = New Font("Microsoft Sans Serif", 8.25!)
        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        TS_ProgressBar.Visible = False
        TS_ProgressBar.Size = New Size(200, 16)
        SS_Dolny.Name = "SS_Dolny"
        SS_Dolny.Dock = DockStyle.Bottom
        SS_Dolny.Items.AddRange(New ToolStripItem() {TSL_Status, TS_ProgressBar})

        _Form_Opcje.Name = "_Form_Opcje"
        _Form_Opcje.Visible = False
        ' This must be set before the panel is first shown, because Wczytaj leaves the grid empty
        ' while Parametry is Nothing.
        _Form_Opcje.Parametry = MyApp_Par_Dodatkowe

        ' Added before the strips. Pokaz_Opcje still calls BringToFront so the panel covers
        ' whatever the form holds when it is shown.
        Controls.Add(_Form_Opcje)
        Controls.Add(TS_Gorny)
        Controls.Add(SS_Dolny)
        ' The handler is attached here, before any companies are added. Filling the list and
        ' selecting an item later therefore already triggers Firma_Zmieniona.
        AddHandler TSCB_Wielofirmowosc.SelectedIndexChanged, AddressOf Firma_Zmieniona
        ' Layout is held back while the docking is set up, then done once by PerformLayout.
        ResumeLayout(False)
        PerformLayout()
    End Sub

    ''' <summary>Remembers the chosen company ("Ostatnia firma" = its database) and sets _Serwer_Baza_Akronim.</summary>
    Private Sub Firma_Zmieniona(sender As Object, e As EventArgs)
        ' When nothing is selected, or the item is not a Firma_Element, TryCast gives Nothing and
        ' the method changes nothing.
        Dim Firma As Firma_Element = TryCast(TSCB_Wielofirmowosc.SelectedItem, Firma_Element)
        If Firma Is Nothing Then Exit Sub
        Module_JK_Tabele._Serwer_Baza_Akronim = Firma.Akronim
        ' Written to this program's own key (not the shared one), so each program remembers its
        ' own last company. No database connection is made here.
        JK_Rejestry.Rejestr_Zapisz("Ostatnia firma", Firma.value, False)
    End Sub

    Private Sub TSB_Opcje_Click(sender As Object, e As EventArgs) Handles TSB_Opcje.Click
        ' The button toggles the panel. Hiding it does not save anything; only Button_Zapisz
        ' saves.
        If _Form_Opcje.Visible Then
            _Form_Opcje.Visible = False
        Else
            Pokaz_Opcje()
        End If
    End Sub

    ''' <summary>Reads the parameters' values, sizes the options panel to the form and shows it in front.</summary>
    Public Sub Pokaz_Opcje()
        ' Wczytaj runs first so the grid shows the registry values as they are now. Edits that
        ' were never saved are discarded, because the rows are rebuilt.
        _Form_Opcje.Wczytaj()
        ' Bottom limit of the panel: the client height minus the visible status strip, minus an
        ' 8-pixel margin. Example: height 600 with a 22-pixel strip gives Dol = 570.
        Dim Dol As Integer = ClientSize.Height - If(SS_Dolny.Visible, SS_Dolny.Height, 0) - 8
        ' Continuing the example with Left = Top = 0 and a width of 800, the size is 800 × 570. On
        ' a very small form the minimum of 300 × 200 wins, even if the panel then runs past the
        ' edge.
        _Form_Opcje.Size = New Size(Math.Max(300, ClientSize.Width - 2 * _Form_Opcje.Left), Math.Max(200, Dol - _Form_Opcje.Top))
        _Form_Opcje.Visible = True
        _Form_Opcje.BringToFront()
    End Sub

End Class

''' <summary>An item of the company selector: shows "acronym;name", value = the company's database.</summary>
Public Class Firma_Element
    ''' <summary>
    ''' Holds the company's database name; Firma_Zmieniona stores it as "Ostatnia firma".
    ''' </summary>
    Public Property value As String
    Public Property Akronim As String
    Public Property Nazwa As String

    Public Overrides Function ToString() As String
        ' JK_CDN_Logowanie_OPT takes the text before the first ';' as the company, so an acronym
        ' containing ';' would be cut there.
        Return Akronim & ";" & Nazwa
    End Function
End Class

''' <summary>The program's extra parameters (registry values) that the options panel lists.</summary>
Public Class Parametry_Dodatkowe

    Public Class Parametr
        Public Nazwa As String
        Public Domyslna As String
        Public Grupa As String
        Public Opis As String
        ''' <summary>
        ''' When it is not empty, Wczytaj shows the value as a drop-down list of these entries.
        ''' </summary>
        Public Dozwolone() As String
    End Class

    ''' <summary>
    ''' AddNew keeps at most one entry per Nazwa.
    ''' </summary>
    Public ReadOnly Lista As New List(Of Parametr)

    ''' <summary>Registers a parameter (Nazwa is its registry value name) and stores Domyslna when it has no value.</summary>
    Public Sub AddNew(Nazwa As String, Domyslna As String, Grupa As String, Optional Opis As String = "", Optional Dozwolone() As String = Nothing)
        ' Registering a name again replaces its definition, and the new entry moves to the end of
        ' the list.
        Lista.RemoveAll(Function(p) p.Nazwa = Nazwa)
        Lista.Add(New Parametr With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Grupa = Grupa, .Opis = Opis, .Dozwolone = Dozwolone})
        ' An existing registry value is kept; Domyslna is stored only when the value is missing.
        JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa(Nazwa, Domyslna)
    End Sub

End Class

''' <summary>
''' The options panel: grid DGV_Opcje (Grupa / Parametr / Wartość; a list of values where the parameter has allowed
''' values), Button_Zapisz (saves the edited values to the registry and closes) and Button_Zamknij.
''' </summary>
Public Class Form_Opcje
    Inherits UserControl

    ''' <summary>
    ''' Set by the owning form; Wczytaj shows an empty grid while it is Nothing.
    ''' </summary>
    Public Parametry As Parametry_Dodatkowe
    Public Label_Tytul As New Label
    Public DGV_Opcje As New DataGridView
    Public WithEvents Button_Zapisz As New Button
    Public WithEvents Button_Zamknij As New Button

    Public Sub New()
        BorderStyle = BorderStyle.FixedSingle
        BackColor = SystemColors.Control
        Size = New Size(680, 560)

        Label_Tytul.Text = "Opcje programu"
        Label_Tytul.Font = New Font("Microsoft Sans Serif", 10.0!, FontStyle.Bold)
        Label_Tytul.SetBounds(8, 8, 400, 22)

        DGV_Opcje.AllowUserToAddRows = False
        DGV_Opcje.AllowUserToDeleteRows = False
        DGV_Opcje.RowHeadersVisible = False
        DGV_Opcje.SelectionMode = DataGridViewSelectionMode.CellSelect
        ' Editing starts as soon as a cell is entered, so a list cell opens with a single click.
        DGV_Opcje.EditMode = DataGridViewEditMode.EditOnEnter
        DGV_Opcje.BackgroundColor = Color.White
        DGV_Opcje.Columns.Add("Grupa", "Grupa")
        DGV_Opcje.Columns.Add("Parametr", "Parametr")
        DGV_Opcje.Columns.Add("Wartosc", "Wartość")
        ' Both text columns are read-only, so only values can be edited. The Parametr cell also
        ' supplies the registry name that Zapisz writes to.
        DGV_Opcje.Columns("Grupa").ReadOnly = True
        DGV_Opcje.Columns("Grupa").Width = 85
        DGV_Opcje.Columns("Parametr").ReadOnly = True
        DGV_Opcje.Columns("Parametr").Width = 390
        DGV_Opcje.Columns("Wartosc").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DGV_Opcje.Location = New Point(8, 34)
        DGV_Opcje.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Stops the grid from raising its default error for a value that does not fit its cell,
        ' such as a list value missing from its items.
        AddHandler DGV_Opcje.DataError, Sub(s, e) e.ThrowException = False

        Button_Zapisz.Text = "Zapisz"
        Button_Zamknij.Text = "Zamknij"
        Button_Zapisz.Size = New Size(90, 28)
        Button_Zamknij.Size = New Size(90, 28)
        Button_Zapisz.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Button_Zamknij.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' Lays the controls out for the starting size; their anchors then follow later resizes
        ' such as the one in Pokaz_Opcje.
        Rozmiesc()
        Controls.AddRange(New Control() {Label_Tytul, DGV_Opcje, Button_Zapisz, Button_Zamknij})
    End Sub

    Private Sub Rozmiesc()
        ' 34 is the grid's top; 44 leaves room for the 28-pixel buttons plus two 8-pixel margins.
        ' Example: a 680 × 560 client area gives a 664 × 482 grid.
        DGV_Opcje.Size = New Size(ClientSize.Width - 16, ClientSize.Height - 34 - 44)
        ' Continuing the example, Zamknij goes to (582, 524) and Zapisz 98 pixels to its left, at
        ' x = 484.
        Button_Zamknij.Location = New Point(ClientSize.Width - 8 - Button_Zamknij.Width, ClientSize.Height - 8 - Button_Zamknij.Height)
        Button_Zapisz.Location = New Point(Button_Zamknij.Left - 8 - Button_Zapisz.Width, Button_Zamknij.Top)
    End Sub

    ''' <summary>Fills the grid with the parameters, ordered by group, and their current registry values.</summary>
    Public Sub Wczytaj()
        ' The grid is cleared first, so opening the panel again does not duplicate rows.
        DGV_Opcje.Rows.Clear()
        If Parametry Is Nothing Then Exit Sub
        ' OrderBy is stable, so parameters in the same group keep the order in which they were
        ' added.
        For Each P As Parametry_Dodatkowe.Parametr In Parametry.Lista.OrderBy(Function(x) x.Grupa)
            Dim Wartosc As String = JK_Rejestry.Rejestr_Odczytaj(P.Nazwa, False)
            Dim i As Integer = DGV_Opcje.Rows.Add(P.Grupa, P.Nazwa, Wartosc)
            Dim Wiersz As DataGridViewRow = DGV_Opcje.Rows(i)
            ' The loaded value is kept in Tag so that Zapisz writes only rows that changed.
            Wiersz.Tag = Wartosc
            Wiersz.Cells("Parametr").ToolTipText = P.Nazwa & If(P.Opis <> "", vbCrLf & P.Opis, "")
            If P.Dozwolone IsNot Nothing AndAlso P.Dozwolone.Length > 0 Then
                Dim Lista As New DataGridViewComboBoxCell
                Lista.Items.AddRange(P.Dozwolone)
                ' A current value outside the allowed list is added as an item so the cell can
                ' show it without losing it. Example: {"Tak","Nie"} with an empty stored value
                ' gives the items Tak, Nie and "".
                If Not P.Dozwolone.Contains(Wartosc) Then Lista.Items.Add(Wartosc)
                Lista.Value = Wartosc
                ' Only this row's value cell becomes a list; the other rows keep text cells.
                Wiersz.Cells("Wartosc") = Lista
            End If
        Next
    End Sub

    ''' <summary>Saves every value changed since Wczytaj to the registry.</summary>
    Public Sub Zapisz()
        ' With EditOnEnter a cell is usually still in edit mode, and this commits its value so it
        ' is included in the save.
        DGV_Opcje.EndEdit()
        For Each Wiersz As DataGridViewRow In DGV_Opcje.Rows
            ' An empty cell (Nothing) is saved as "".
            Dim Wartosc As String = If(Wiersz.Cells("Wartosc").Value, "").ToString
            If Wartosc <> CStr(Wiersz.Tag) Then
                JK_Rejestry.Rejestr_Zapisz(Wiersz.Cells("Parametr").Value.ToString, Wartosc, False)
                ' Updating Tag means a second Zapisz without further edits writes nothing.
                Wiersz.Tag = Wartosc
            End If
        Next
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Zapisz()
        ' The panel hides after saving. Zamknij hides it without saving, and the next Wczytaj
        ' drops the edits.
        Visible = False
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Visible = False
    End Sub

End Class
