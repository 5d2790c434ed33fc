Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests' UI work on one thread with a message loop (as the program's own thread), answers the modal
''' dialogs that the program opens, and reaches the stand-in database.
''' </summary>
Public Module Ui

    Private Gospodarz As Form
    Private Zegar As Windows.Forms.Timer
    ''' <summary>The messages shown since the test began ("title | text" of JK_Komunikat, the text of MsgBox), each answered OK.</summary>
    Public ReadOnly Komunikaty As New List(Of String)
    ''' <summary>Answers for the other dialogs, tried in order; one returns True when it answered the form.</summary>
    Public ReadOnly Odpowiedzi As New List(Of Func(Of Form, Boolean))

    Public ReadOnly Polaczenie As New SqlConnectionStringBuilder(Environment.GetEnvironmentVariable("OPTIMA_SQL_CONNECTION"))

    Public Sub Run(Akcja As Action)
        If Gospodarz Is Nothing Then Uruchom()
        Dim Blad As Exception = Nothing
        Gospodarz.Invoke(CType(Sub()
                                   Try
                                       Akcja()
                                   Catch ex As Exception
                                       Blad = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
                                   End Try
                               End Sub, MethodInvoker))
        If Blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Blad).Throw()
    End Sub

    Private Sub Uruchom()
        Dim Gotowe As New ManualResetEvent(False)
        Dim Watek As New Thread(Sub()
                                    Gospodarz = New Form With {.ShowInTaskbar = False}
                                    Dim Uchwyt = Gospodarz.Handle
                                    Zegar = New Windows.Forms.Timer With {.Interval = 50}
                                    AddHandler Zegar.Tick, AddressOf Odpowiadaj
                                    Zegar.Start()
                                    Gotowe.Set()
                                    Application.Run()
                                End Sub)
        Watek.SetApartmentState(ApartmentState.STA)
        Watek.IsBackground = True
        Watek.Start()
        Gotowe.WaitOne()
    End Sub

    Private Sub Odpowiadaj(sender As Object, e As EventArgs)
        For Each Okno As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not (Okno.Visible AndAlso Okno.Modal) Then Continue For
            If TypeOf Okno Is JK_Form_Komunikat Then
                Komunikaty.Add(Okno.Text & " | " & CType(Okno, JK_Form_Komunikat).TB_Tekst.Text)
                Okno.DialogResult = DialogResult.OK
            ElseIf Okno.GetType.Name = "MessageBoxForm" Then
                ' MsgBox: Mono's message box form keeps its text in a field of its own.
                Komunikaty.Add(Okno.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Okno).ToString)
                Okno.DialogResult = DialogResult.OK
            Else
                For Each Odpowiedz In Odpowiedzi.ToList
                    If Odpowiedz(Okno) Then Exit For
                Next
            End If
        Next
    End Sub

    ''' <summary>Answers the next dialog of type T with Akcja (which sets the DialogResult), once.</summary>
    Public Sub Odpowiedz_Na(Of T As Form)(Akcja As Action(Of T))
        Dim Odpowiedz As Func(Of Form, Boolean) = Nothing
        Odpowiedz = Function(Okno As Form)
                        If Not TypeOf Okno Is T Then Return False
                        Odpowiedzi.Remove(Odpowiedz)
                        Akcja(CType(Okno, T))
                        Return True
                    End Function
        Odpowiedzi.Add(Odpowiedz)
    End Sub

    ''' <summary>A clean start for a test: its own settings (connection to the stand-in, the sample company), no mappings, no answers left.</summary>
    Public Sub Nowy_Test()
        Komunikaty.Clear()
        Odpowiedzi.Clear()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK", False)
        JK_Rejestry.Rejestr_Zapisz("Serwer", Polaczenie.DataSource, False)
        JK_Rejestry.Rejestr_Zapisz("Serwer_Integrated_Security", "False", False)
        JK_Rejestry.Rejestr_Zapisz("Serwer_User", Polaczenie.UserID, False)
        JK_Rejestry.Rejestr_Zapisz("Serwer_Haslo", Polaczenie.Password, False)
        JK_Rejestry.Rejestr_Zapisz("Ostatnia firma", "CDN_Firma_Demo", False)
        Module_JK_Licencja._Czy_Wersja_Demo = True
        Baza("DROP TABLE IF EXISTS JK_Mapowania_Elem; DROP TABLE IF EXISTS JK_Mapowania")
    End Sub

    ''' <summary>Form1 as the program starts it: created, then shown (Me_Load).</summary>
    Public Function Otworz_Form1() As Form1
        Dim F As New Form1
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    ''' <summary>What "Wskaż plik" does once the user picked Plik: the file box, Importuj_Dane, the buttons.</summary>
    Public Sub Wczytaj(F As Form1, Plik As String)
        F.OpenFileDialog1.FileName = Plik
        F.TextBox1.Text = Plik
        GetType(Form1).GetMethod("Importuj_Dane", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, Nothing)
        F.Button_Zapisz.Enabled = True
        F.Button_Mapowania.Enabled = True
    End Sub

    ''' <summary>Writes Tekst to a new file with the extension and encoding a source uses.</summary>
    Public Function Plik(Tekst As String, Rozszerzenie As String, Optional Kodowanie As Text.Encoding = Nothing) As String
        Dim Sciezka As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & "." & Rozszerzenie)
        File.WriteAllText(Sciezka, Tekst, If(Kodowanie, New Text.UTF8Encoding(False)))
        Return Sciezka
    End Function

    ''' <summary>The grid's column as texts, row by row.</summary>
    Public Function Kolumna(F As Form1, Nazwa As String) As String()
        Return F.dt.Rows.Cast(Of DataRow).Select(Function(r) r(Nazwa).ToString).ToArray
    End Function

    ''' <summary>Runs SQL on the sample company's stand-in database; a SELECT gives its rows.</summary>
    Public Function Baza(Sql As String, Optional Firma As String = "CDN_Firma_Demo") As DataTable
        Dim Wynik As New DataTable
        Dim Tekst As New SqlConnectionStringBuilder(Polaczenie.ConnectionString) With {.InitialCatalog = Firma}
        Using Pol As New SqlConnection(Tekst.ConnectionString), Adapter As New SqlDataAdapter(Sql, Pol)
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function

    Public Function Dziennik() As String
        Return If(Module_Form_Status.Okno_Statusu Is Nothing, "", Module_Form_Status.Okno_Statusu.RTB_Opis.Text)
    End Function

End Module
