' Stand-in for Optima's COM libraries.
' OP_KALB2Lib: attribute classes, employees' attributes and their history.
' OP_KALBLib: working time summaries (held in memory only; nothing is saved).
Imports CDNBase

Namespace OP_KALB2Lib

   ''' <summary>An attribute class (CDN.OAtrybutyKlasy).</summary>
   Public Class KlasaAtrybutowClass

      Public ReadOnly Property ID As Integer
      Public ReadOnly Property Nazwa As String

      Public Sub New()
      End Sub

      Friend Sub New(w As DataRow)
         ID = Baza.Pole(Of Integer)(w, "ATK_AtkId")
         Nazwa = Baza.Pole(Of String)(w, "ATK_Nazwa")
      End Sub

   End Class

   ''' <summary>An employee's attribute (CDN.OAtrybuty).</summary>
   Public Class AtrybutClass

      Friend ReadOnly R As Rekord
      Private _atkId As Integer
      Private _nazwaKlasy As String
      Private _klasa As KlasaAtrybutowClass

      ''' <summary>History entries (CDN.OAtrybutyHist), items AtrybutHistClass.</summary>
      Public ReadOnly Property Historia As ClientCollectionClass

      Public Sub New()
         Me.New(Nothing, 0, Nothing)
      End Sub

      Friend Sub New(sesja As Session, praId As Integer, w As DataRow)
         R = New Rekord(Me, sesja, "CDN.OAtrybuty", "OAT_OatId", {"OAT_PrcId", "OAT_AtkId", "OAT_NazwaKlasy"},
                        Function() New Object() {praId, _atkId, _nazwaKlasy}, Nothing, w, True)
         If w IsNot Nothing Then
            _atkId = Baza.Pole(Of Integer)(w, "OAT_AtkId")
            _nazwaKlasy = Baza.Pole(Of String)(w, "OAT_NazwaKlasy")
         End If
         Historia = New ClientCollectionClass(sesja, "CDN.OAtrybutyHist", "OAH_OahId",
            Function(h) New AtrybutHistClass(sesja, R, h), "OAH_OatId", Function() R.ID,
            Function() New AtrybutHistClass(sesja, R, Nothing).R)
      End Sub

      Public Property Klasa As KlasaAtrybutowClass
         Get
            If _klasa Is Nothing AndAlso _atkId <> 0 AndAlso R.Sesja IsNot Nothing Then
               Dim klasy As ClientCollectionClass = CType(R.Sesja.CreateObject("CDNKalend.KlasyAtrybutow"), ClientCollectionClass)
               _klasa = CType(klasy("ATK_AtkId = " & _atkId), KlasaAtrybutowClass)
            End If
            Return _klasa
         End Get
         Set(value As KlasaAtrybutowClass)
            _klasa = value
            R.Ustaw(_atkId, If(value Is Nothing, 0, value.ID))
            R.Ustaw(_nazwaKlasy, If(value Is Nothing, Nothing, value.Nazwa))
         End Set
      End Property

   End Class

   ''' <summary>A history entry of an attribute (CDN.OAtrybutyHist); a new one is saved once confirmed by AktualizujHistorie.</summary>
   Public Class AtrybutHistClass

      Friend ReadOnly R As Rekord
      Public ReadOnly Property Okres As OkresClass
      Private _wartosc As String

      Friend Sub New(sesja As Session, atrybut As Rekord, w As DataRow)
         R = New Rekord(Me, sesja, "CDN.OAtrybutyHist", "OAH_OahId", {"OAH_OatId", "OAH_OkresOd", "OAH_OkresDo", "OAH_Wartosc"},
                        Function() New Object() {atrybut.ID, Okres.Od, Okres.Do, _wartosc}, atrybut, w, False)
         If w Is Nothing Then
            Okres = New OkresClass(R, Nothing, Nothing)
         Else
            Okres = New OkresClass(R, Baza.Pole(Of Date)(w, "OAH_OkresOd"), Baza.Pole(Of Date)(w, "OAH_OkresDo"))
            _wartosc = Baza.Pole(Of String)(w, "OAH_Wartosc")
         End If
      End Sub

      Public Property Wartosc As String
         Get
            Return _wartosc
         End Get
         Set(value As String)
            R.Ustaw(_wartosc, value)
         End Set
      End Property

      ''' <summary>Keeps the entry for the session's Save.</summary>
      Public Sub AktualizujHistorie()
         R.Rejestruj()
      End Sub

   End Class

End Namespace

Namespace OP_KALBLib

   ''' <summary>An employee's working time.</summary>
   Public Class CzasPracyClass

      Private ReadOnly _zestawienia As New ZestawieniaCzasuPracy()

      Friend Sub New()
      End Sub

      Public Function Zestawienia() As ZestawieniaCzasuPracy
         Return _zestawienia
      End Function

   End Class

   ''' <summary>Working time summaries (in memory only).</summary>
   Public Class ZestawieniaCzasuPracy

      Private ReadOnly _pozycje As New List(Of ZestCzasuPracy)

      Friend Sub New()
      End Sub

      Public Function AddNew() As ZestCzasuPracy
         Dim z As New ZestCzasuPracy()
         _pozycje.Add(z)
         Return z
      End Function

   End Class

   ''' <summary>One working time summary; the times are "HH:mm" texts.</summary>
   Public Class ZestCzasuPracy

      Friend Sub New()
      End Sub

      Public ReadOnly Property Okres As New OkresClass(Nothing, Nothing, Nothing)
      Public Property Ilosc As Integer
      Public Property Czas As String
      Public Property CzasNoc As String
      Public Property CzasSW As String
      Public Property CzasWolne As String
      Public Property Nadgodziny50 As String
      Public Property Nadgodziny100 As String

   End Class

End Namespace
