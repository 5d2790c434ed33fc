' Stand-in for Optima's COM libraries.
' CDNPrac: employees with their pay components (and their history), attributes and per-diems.
Imports CDNBase

Namespace CDNPrac

   ''' <summary>The list of employees (view CDN.Pracownicy); items are Pracownik.</summary>
   Public Class Pracownicy
      Inherits ClientCollectionClass

      Friend Sub New(sesja As Session)
         MyBase.New(sesja, "CDN.Pracownicy", "PRA_PraId",
                    Function(w) New Pracownik(sesja, Baza.Pole(Of Integer)(w, "PRA_PraId")))
      End Sub

   End Class

   Public Class Pracownik

      Private ReadOnly _sesja As Session
      Private _dodatki As ClientCollectionClass
      Private _atrybuty As ClientCollectionClass
      Private _diety As ClientCollectionClass

      Public Sub New()
      End Sub

      Friend Sub New(sesja As Session, id As Integer)
         _sesja = sesja
         Me.ID = id
      End Sub

      ''' <summary>PRA_PraId.</summary>
      Public ReadOnly Property ID As Integer

      ''' <summary>The employee's history; entry 0 leads back to the employee.</summary>
      Public ReadOnly Property Historia(index As Integer) As PracHist
         Get
            If index <> 0 Then Throw New IndexOutOfRangeException("Brak wpisu historii pracownika o indeksie " & index & ".")
            Return New PracHist(Me)
         End Get
      End Property

      ''' <summary>Pay components (CDN.Dodatki), items DodatekClass.</summary>
      Public ReadOnly Property Dodatki As ClientCollectionClass
         Get
            If _dodatki Is Nothing Then
               _dodatki = New ClientCollectionClass(_sesja, "CDN.Dodatki", "DOD_DodId",
                  Function(w) New DodatekClass(_sesja, Me, w), "DOD_PraId", Function() ID,
                  Function() New DodatekClass(_sesja, Me, Nothing).R)
            End If
            Return _dodatki
         End Get
      End Property

      ''' <summary>Attributes (CDN.OAtrybuty), items OP_KALB2Lib.AtrybutClass.</summary>
      Public ReadOnly Property Atrybuty As ClientCollectionClass
         Get
            If _atrybuty Is Nothing Then
               _atrybuty = New ClientCollectionClass(_sesja, "CDN.OAtrybuty", "OAT_OatId",
                  Function(w) New OP_KALB2Lib.AtrybutClass(_sesja, ID, w), "OAT_PrcId", Function() ID,
                  Function() New OP_KALB2Lib.AtrybutClass(_sesja, ID, Nothing).R)
            End If
            Return _atrybuty
         End Get
      End Property

      ''' <summary>Per-diems (CDN.PracDiety), items PracDieta.</summary>
      Public ReadOnly Property PracDiety As ClientCollectionClass
         Get
            If _diety Is Nothing Then
               _diety = New ClientCollectionClass(_sesja, "CDN.PracDiety", "PDI_PdiId",
                  Function(w) New PracDieta(_sesja, ID, w), "PDI_PraId", Function() ID,
                  Function() New PracDieta(_sesja, ID, Nothing).R)
            End If
            Return _diety
         End Get
      End Property

      Public Function CzasPracy() As OP_KALBLib.CzasPracyClass
         Return New OP_KALBLib.CzasPracyClass()
      End Function

   End Class

   ''' <summary>An entry of an employee's history.</summary>
   Public Class PracHist

      Public ReadOnly Property Pracownik As Pracownik

      Friend Sub New(pracownik As Pracownik)
         Me.Pracownik = pracownik
      End Sub

   End Class

   ''' <summary>A pay component (CDN.Dodatki); a new one comes with one history entry.</summary>
   Public Class DodatekClass

      Friend ReadOnly R As Rekord
      Private _nazwa As String

      ''' <summary>History entries (CDN.DodHist), items DodatekHisClass.</summary>
      Public ReadOnly Property Historia As ClientCollectionClass

      Friend Sub New(sesja As Session, pracownik As Pracownik, w As DataRow)
         R = New Rekord(Me, sesja, "CDN.Dodatki", "DOD_DodId", {"DOD_PraId", "DOD_Nazwa"},
                        Function() New Object() {pracownik.ID, _nazwa}, Nothing, w, True)
         If w IsNot Nothing Then _nazwa = Baza.Pole(Of String)(w, "DOD_Nazwa")
         Historia = New ClientCollectionClass(sesja, "CDN.DodHist", "DOH_DohId",
            Function(h) New DodatekHisClass(sesja, R, h), "DOH_DodId", Function() R.ID,
            Function() New DodatekHisClass(sesja, R, Nothing).R)
         If w Is Nothing Then Historia.AddNew()
      End Sub

      Public Property Nazwa As String
         Get
            Return _nazwa
         End Get
         Set(value As String)
            R.Ustaw(_nazwa, value)
         End Set
      End Property

   End Class

   ''' <summary>A history entry of a pay component (CDN.DodHist).</summary>
   Public Class DodatekHisClass

      Friend ReadOnly R As Rekord
      ''' <summary>The pay component type (DOH_TwpId) through Skladnik.TypSkladnika.</summary>
      Public ReadOnly Property Skladnik As CDNWypb.WypZrodloExt
      Public ReadOnly Property Okres As OkresClass
      Public ReadOnly Property Wazny As OkresClass
      Private _nazwa As String
      Private _symbol As String
      Private _wartosc1 As Double
      Private _wartosc2 As Double

      Friend Sub New(sesja As Session, dodatek As Rekord, w As DataRow)
         R = New Rekord(Me, sesja, "CDN.DodHist", "DOH_DohId",
                        {"DOH_DodId", "DOH_TwpId", "DOH_ListaPlacSymbol", "DOH_Nazwa", "DOH_OkresOd", "DOH_OkresDo",
                         "DOH_WaznyOd", "DOH_WaznyDo", "DOH_Wartosc1", "DOH_Wartosc2"},
                        Function() New Object() {dodatek.ID, Skladnik.TwpId, _symbol, _nazwa, Okres.Od, Okres.Do,
                                                 Wazny.Od, Wazny.Do, _wartosc1, _wartosc2},
                        dodatek, w, True)
         If w Is Nothing Then
            Skladnik = New CDNWypb.WypZrodloExt(R, 0)
            Okres = New OkresClass(R, Nothing, Nothing)
            Wazny = New OkresClass(R, Nothing, Nothing)
         Else
            Skladnik = New CDNWypb.WypZrodloExt(R, Baza.Pole(Of Integer)(w, "DOH_TwpId"))
            Okres = New OkresClass(R, Baza.Pole(Of Date)(w, "DOH_OkresOd"), Baza.Pole(Of Date)(w, "DOH_OkresDo"))
            Wazny = New OkresClass(R, Baza.Pole(Of Date)(w, "DOH_WaznyOd"), Baza.Pole(Of Date)(w, "DOH_WaznyDo"))
            _symbol = Baza.Pole(Of String)(w, "DOH_ListaPlacSymbol")
            _nazwa = Baza.Pole(Of String)(w, "DOH_Nazwa")
            _wartosc1 = Baza.Pole(Of Double)(w, "DOH_Wartosc1")
            _wartosc2 = Baza.Pole(Of Double)(w, "DOH_Wartosc2")
         End If
      End Sub

      Public Property Nazwa As String
         Get
            Return _nazwa
         End Get
         Set(value As String)
            R.Ustaw(_nazwa, value)
         End Set
      End Property

      Public Property Wartosc1 As Double
         Get
            Return _wartosc1
         End Get
         Set(value As Double)
            R.Ustaw(_wartosc1, value)
         End Set
      End Property

      Public Property Wartosc2 As Double
         Get
            Return _wartosc2
         End Get
         Set(value As Double)
            R.Ustaw(_wartosc2, value)
         End Set
      End Property

      ''' <summary>The payroll list: takes a CDNHeal.DefinicjaDokumentu (or a symbol), gives the symbol.</summary>
      Public Property ListaPlacSymbol As Object
         Get
            Return _symbol
         End Get
         Set(value As Object)
            Dim definicja As CDNHeal.DefinicjaDokumentu = TryCast(value, CDNHeal.DefinicjaDokumentu)
            R.Ustaw(_symbol, If(definicja IsNot Nothing, definicja.Symbol, If(value Is Nothing, Nothing, value.ToString())))
         End Set
      End Property

   End Class

   ''' <summary>A per-diem (CDN.PracDiety).</summary>
   Public Class PracDieta

      Friend ReadOnly R As Rekord
      Private _kraj As String
      Private _okresOd As Date
      Private _okresDo As Date
      Private _kwota As Double

      Public Sub New()
         Me.New(Nothing, 0, Nothing)
      End Sub

      Friend Sub New(sesja As Session, praId As Integer, w As DataRow)
         R = New Rekord(Me, sesja, "CDN.PracDiety", "PDI_PdiId",
                        {"PDI_PraId", "PDI_Kraj", "PDI_OkresOd", "PDI_OkresDo", "PDI_KwotaDiety"},
                        Function() New Object() {praId, _kraj, _okresOd, _okresDo, _kwota}, Nothing, w, True)
         If w IsNot Nothing Then
            _kraj = Baza.Pole(Of String)(w, "PDI_Kraj")
            _okresOd = Baza.Pole(Of Date)(w, "PDI_OkresOd")
            _okresDo = Baza.Pole(Of Date)(w, "PDI_OkresDo")
            _kwota = Baza.Pole(Of Double)(w, "PDI_KwotaDiety")
         End If
      End Sub

      Public Property Kraj As String
         Get
            Return _kraj
         End Get
         Set(value As String)
            R.Ustaw(_kraj, value)
         End Set
      End Property

      Public Property OkresOd As Date
         Get
            Return _okresOd
         End Get
         Set(value As Date)
            R.Ustaw(_okresOd, value)
         End Set
      End Property

      Public Property OkresDo As Date
         Get
            Return _okresDo
         End Get
         Set(value As Date)
            R.Ustaw(_okresDo, value)
         End Set
      End Property

      Public Property KwotaDiety As Double
         Get
            Return _kwota
         End Get
         Set(value As Double)
            R.Ustaw(_kwota, value)
         End Set
      End Property

   End Class

End Namespace
