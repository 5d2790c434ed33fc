' Stand-in for Optima's COM libraries.
' CDNBase: logging in to a company, sessions, the generic collection and the
' bookkeeping that lets Session.Save write what the session added or changed.

Namespace CDNBase

   ''' <summary>The application object: the entry point for logging in.</summary>
   Public Class ApplicationClass

      Private Const ZmiennaPolaczenia As String = "OPTIMA_SQL_CONNECTION"

      Public Sub New()
      End Sub

      ''' <summary>
      ''' Logs in to the company whose acronym is <paramref name="Firma"/> (CDN.Bazy.Baz_Nazwa in the
      ''' configuration database). The SQL server comes from the environment variable
      ''' OPTIMA_SQL_CONNECTION (a SqlClient connection string without the database).
      ''' </summary>
      Public Function Login([Operator] As String, Haslo As String, Firma As String) As Global.CDNBase.Login
         Dim polaczenie As String = Environment.GetEnvironmentVariable(ZmiennaPolaczenia)
         If String.IsNullOrWhiteSpace(polaczenie) Then
            Throw New Exception("Nie ustawiono zmiennej środowiskowej " & ZmiennaPolaczenia &
                                " (parametry połączenia z serwerem SQL bez nazwy bazy, np. ""Data Source=127.0.0.1,14330;User ID=optima;Password=optima"").")
         End If
         Dim firmaAkronim As String = If(Firma, "").Trim()
         Dim b As New SqlConnectionStringBuilder(polaczenie) With {.InitialCatalog = "CDN_KNF_Konfiguracja"}
         Dim t As DataTable = Baza.Zapytanie(b.ConnectionString,
            "SELECT Baz_NazwaBazy FROM CDN.Bazy WHERE Baz_Nazwa = @firma ORDER BY Baz_BazId", "@firma", firmaAkronim)
         If t.Rows.Count = 0 OrElse IsDBNull(t.Rows(0)(0)) Then
            Throw New Exception("Nie znaleziono firmy '" & firmaAkronim & "' w konfiguracji.")
         End If
         b.InitialCatalog = CStr(t.Rows(0)(0)).Trim()
         Return New Global.CDNBase.Login(b.ConnectionString)
      End Function

   End Class

   ''' <summary>A logged-in company.</summary>
   Public Class Login

      Friend ReadOnly Polaczenie As String

      Friend Sub New(polaczenie As String)
         Me.Polaczenie = polaczenie
      End Sub

      ''' <summary>A new session on every call.</summary>
      Public Function CreateSession() As Session
         Return New Session(Polaczenie)
      End Function

   End Class

   ''' <summary>A unit of work: objects are read through it and Save writes what it added or changed.</summary>
   Public Class Session

      Friend ReadOnly Polaczenie As String
      Friend ReadOnly Zmiany As New List(Of Rekord)

      Friend Sub New(polaczenie As String)
         Me.Polaczenie = polaczenie
      End Sub

      Public Function CreateObject(name As String) As Object
         Select Case If(name, "").Trim().ToUpperInvariant()
            Case "CDN.PRACOWNICY"
               Return New CDNPrac.Pracownicy(Me)
            Case "CDNPLCFG.TYPYSKLADNIKOW"
               Return New ClientCollectionClass(Me, "CDN.TypWyplata", "TWP_TwpId",
                                                Function(w) New CDNPlcfg.TypSkladnika(w))
            Case "CDN.DEFINICJEDOKUMENTOW"
               Return New ClientCollectionClass(Me, "CDN.DokDefinicje", "DDf_DDfID",
                                                Function(w) New CDNHeal.DefinicjaDokumentu(w))
            Case "CDNKALEND.KLASYATRYBUTOW"
               Return New ClientCollectionClass(Me, "CDN.OAtrybutyKlasy", "ATK_AtkId",
                                                Function(w) New OP_KALB2Lib.KlasaAtrybutowClass(w))
            Case Else
               Throw New Exception("Nieznany obiekt '" & name & "' - nie można go utworzyć.")
         End Select
      End Function

      ''' <summary>Writes the new and changed objects of this session, then forgets them.</summary>
      Public Sub Save()
         If Zmiany.Count = 0 Then Return
         Using cn As New SqlConnection(Polaczenie)
            cn.Open()
            For Each r As Rekord In Zmiany.ToArray()
               r.Zapisz(cn)
            Next
         End Using
         For Each r As Rekord In Zmiany
            r.WSesji = False
         Next
         Zmiany.Clear()
      End Sub

   End Class

   ''' <summary>
   ''' A collection of objects kept in one table. Item(String) takes a T-SQL WHERE fragment and
   ''' returns the first matching row's object (none: an exception); Item(Integer) takes an index.
   ''' </summary>
   Public Class ClientCollectionClass

      Friend ReadOnly Sesja As Session
      Friend ReadOnly Tabela As String
      Friend ReadOnly IdKolumna As String
      Friend ReadOnly ZWiersza As Func(Of DataRow, Object)
      Friend ReadOnly WlKolumna As String           ' owner's column, Nothing for a dictionary
      Friend ReadOnly WlId As Func(Of Integer)      ' owner's id, 0 while the owner is not saved
      Friend ReadOnly Utworz As Func(Of Rekord)     ' AddNew, Nothing where adding is not offered
      Friend ReadOnly Nowe As New List(Of Rekord)

      Friend Sub New(sesja As Session, tabela As String, idKolumna As String, zWiersza As Func(Of DataRow, Object),
                     Optional wlKolumna As String = Nothing, Optional wlId As Func(Of Integer) = Nothing,
                     Optional utworz As Func(Of Rekord) = Nothing)
         Me.Sesja = sesja
         Me.Tabela = tabela
         Me.IdKolumna = idKolumna
         Me.ZWiersza = zWiersza
         Me.WlKolumna = wlKolumna
         Me.WlId = wlId
         Me.Utworz = utworz
      End Sub

      Default Public ReadOnly Property Item(index As Object) As Object
         Get
            If TypeOf index Is String Then
               Dim t As DataTable = Wiersze(CStr(index))
               If t.Rows.Count = 0 Then
                  Throw New Exception("Nie znaleziono obiektu w " & Tabela & " spełniającego warunek: " & CStr(index))
               End If
               Return ZWiersza(t.Rows(0))
            End If
            Dim i As Integer = Convert.ToInt32(index)
            Dim zapisane As DataTable = Wiersze(Nothing)
            If i >= 0 AndAlso i < zapisane.Rows.Count Then Return ZWiersza(zapisane.Rows(i))
            Dim nowe As List(Of Rekord) = NoweNiezapisane()
            i -= zapisane.Rows.Count
            If i >= 0 AndAlso i < nowe.Count Then Return nowe(i).Obiekt
            Throw New IndexOutOfRangeException("Brak elementu o indeksie " & CStr(index) & " w " & Tabela & ".")
         End Get
      End Property

      Public Function AddNew() As Object
         If Utworz Is Nothing Then Throw New NotSupportedException("Ta kolekcja (" & Tabela & ") nie pozwala dodawać obiektów.")
         Dim r As Rekord = Utworz.Invoke()
         Nowe.Add(r)
         Return r.Obiekt
      End Function

      Public ReadOnly Property Count As Integer
         Get
            Return Wiersze(Nothing).Rows.Count + NoweNiezapisane().Count
         End Get
      End Property

      Private Function NoweNiezapisane() As List(Of Rekord)
         Return Nowe.FindAll(Function(r) r.Nowy)
      End Function

      ''' <summary>The saved rows (of the owner, where there is one) that match the filter, by id.</summary>
      Private Function Wiersze(filtr As String) As DataTable
         Dim warunki As New List(Of String)
         Dim wl As Integer = 0
         If WlKolumna IsNot Nothing Then
            wl = WlId.Invoke()
            If wl = 0 Then Return New DataTable()   ' an unsaved owner has no saved rows
            warunki.Add(WlKolumna & " = @wl")
         End If
         If Not String.IsNullOrWhiteSpace(filtr) Then warunki.Add("(" & filtr & ")")
         Dim sql As String = "SELECT * FROM " & Tabela &
                             If(warunki.Count > 0, " WHERE " & String.Join(" AND ", warunki), "") &
                             " ORDER BY " & IdKolumna
         If Sesja Is Nothing Then Throw New InvalidOperationException("Obiekt nie pochodzi z sesji.")
         Return If(WlKolumna Is Nothing, Baza.Zapytanie(Sesja.Polaczenie, sql),
                                         Baza.Zapytanie(Sesja.Polaczenie, sql, "@wl", wl))
      End Function

   End Class

   ''' <summary>From .. to, as Okres / Wazny of several objects.</summary>
   Public Class OkresClass

      Private ReadOnly _wlasciciel As Rekord
      Private _od As Date
      Private _do As Date

      Friend Sub New(wlasciciel As Rekord, od As Date, [do] As Date)
         _wlasciciel = wlasciciel
         _od = od
         _do = [do]
      End Sub

      Public Property Od As Date
         Get
            Return _od
         End Get
         Set(value As Date)
            If _wlasciciel Is Nothing Then _od = value Else _wlasciciel.Ustaw(_od, value)
         End Set
      End Property

      Public Property [Do] As Date
         Get
            Return _do
         End Get
         Set(value As Date)
            If _wlasciciel Is Nothing Then _do = value Else _wlasciciel.Ustaw(_do, value)
         End Set
      End Property

   End Class

   ''' <summary>
   ''' The persistence state of one object kept in a table: new objects are added to their session
   ''' when created (or, for attribute history, when confirmed); loaded ones on their first change.
   ''' </summary>
   Friend Class Rekord

      Friend ReadOnly Obiekt As Object
      Friend ReadOnly Sesja As Session
      Friend ReadOnly Tabela As String
      Friend ReadOnly IdKolumna As String
      Friend ReadOnly Kolumny As String()
      Friend ReadOnly Wartosci As Func(Of Object())   ' values of Kolumny, read when saving
      Friend ReadOnly Rodzic As Rekord                ' saved first when it is new
      Friend ID As Integer
      Friend Nowy As Boolean
      Friend Zmieniony As Boolean
      Friend WSesji As Boolean

      Friend Sub New(obiekt As Object, sesja As Session, tabela As String, idKolumna As String, kolumny As String(),
                     wartosci As Func(Of Object()), rodzic As Rekord, wiersz As DataRow, odRazu As Boolean)
         Me.Obiekt = obiekt
         Me.Sesja = sesja
         Me.Tabela = tabela
         Me.IdKolumna = idKolumna
         Me.Kolumny = kolumny
         Me.Wartosci = wartosci
         Me.Rodzic = rodzic
         If wiersz Is Nothing Then
            Nowy = True
            If odRazu Then Rejestruj()
         Else
            ID = Baza.Pole(Of Integer)(wiersz, idKolumna)
         End If
      End Sub

      Friend Sub Rejestruj()
         If WSesji OrElse Sesja Is Nothing Then Return
         Sesja.Zmiany.Add(Me)
         WSesji = True
      End Sub

      Friend Sub Zmien()
         Zmieniony = True
         If Not Nowy Then Rejestruj()
      End Sub

      Friend Sub Ustaw(Of T)(ByRef pole As T, value As T)
         If Object.Equals(pole, value) Then Return
         pole = value
         Zmien()
      End Sub

      Friend Sub Zapisz(cn As SqlConnection)
         If Rodzic IsNot Nothing AndAlso Rodzic.Nowy Then Rodzic.Zapisz(cn)
         If Not Nowy AndAlso Not Zmieniony Then Return
         Dim w As Object() = Wartosci.Invoke()
         Using cmd As New SqlCommand() With {.Connection = cn}
            Dim nazwy As New List(Of String)
            For i As Integer = 0 To Kolumny.Length - 1
               cmd.Parameters.Add(Baza.Parametr("@p" & i, w(i)))
               nazwy.Add("@p" & i)
            Next
            If Nowy Then
               cmd.CommandText = "INSERT INTO " & Tabela & " (" & String.Join(", ", Kolumny) & ") OUTPUT INSERTED." &
                                 IdKolumna & " VALUES (" & String.Join(", ", nazwy) & ")"
               ID = Convert.ToInt32(cmd.ExecuteScalar())
            Else
               Dim ustaw As New List(Of String)
               For i As Integer = 0 To Kolumny.Length - 1
                  ustaw.Add(Kolumny(i) & " = " & nazwy(i))
               Next
               cmd.CommandText = "UPDATE " & Tabela & " SET " & String.Join(", ", ustaw) & " WHERE " & IdKolumna & " = @id"
               cmd.Parameters.Add(Baza.Parametr("@id", ID))
               cmd.ExecuteNonQuery()
            End If
         End Using
         Nowy = False
         Zmieniony = False
      End Sub

   End Class

   ''' <summary>SQL helpers: parameterised queries and typed reading of row values.</summary>
   Friend Module Baza

      ''' <summary>Runs a query; <paramref name="parametry"/> are name, value pairs.</summary>
      Friend Function Zapytanie(polaczenie As String, sql As String, ParamArray parametry As Object()) As DataTable
         Dim t As New DataTable()
         Using cn As New SqlConnection(polaczenie), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To parametry.Length - 2 Step 2
               cmd.Parameters.Add(Parametr(CStr(parametry(i)), parametry(i + 1)))
            Next
            cn.Open()
            Using rd As SqlDataReader = cmd.ExecuteReader()
               t.Load(rd)
            End Using
         End Using
         Return t
      End Function

      ''' <summary>A typed parameter; Nothing and an unset date (Date.MinValue) become NULL.</summary>
      Friend Function Parametr(nazwa As String, value As Object) As SqlParameter
         Dim p As New SqlParameter(nazwa, SqlDbType.NVarChar)
         If TypeOf value Is Date Then
            p.SqlDbType = SqlDbType.DateTime
            If CDate(value) = Date.MinValue Then value = Nothing
         ElseIf TypeOf value Is Double Then
            p.SqlDbType = SqlDbType.Float
         ElseIf TypeOf value Is Integer Then
            p.SqlDbType = SqlDbType.Int
         End If
         p.Value = If(value, DBNull.Value)
         Return p
      End Function

      ''' <summary>A column's value as T (NULL: T's default).</summary>
      Friend Function Pole(Of T)(wiersz As DataRow, kolumna As String) As T
         Dim v As Object = wiersz(kolumna)
         If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
         Return CType(Convert.ChangeType(v, GetType(T)), T)
      End Function

   End Module

End Namespace
