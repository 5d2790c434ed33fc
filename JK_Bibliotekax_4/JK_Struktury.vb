''' <summary>
''' The records that the readers fill. The collections are Structures: a reader may set one to Nothing and add to it
''' at once, so the list is made on the first add and an untouched collection iterates as empty.
''' </summary>
Public Module JK_Struktury

    Public Structure DniPracy_Class
        ''' <summary>
        ''' Stays Nothing until the first DniPracy_AddNew. A copy of the structure taken before that
        ''' keeps Nothing and never sees the items added later, while copies taken afterwards share
        ''' the same list.
        ''' </summary>
        Private _Dni As List(Of DzienPracy)

        Public ReadOnly Property DniPracy As List(Of DzienPracy)
            Get
                ' While _Dni is Nothing, each call returns a new empty list. Anything added to
                ' that list is lost, so items must go through DniPracy_AddNew.
                Return If(_Dni, New List(Of DzienPracy))
            End Get
        End Property

        Public Sub DniPracy_AddNew(Dzien As DzienPracy)
            If _Dni Is Nothing Then _Dni = New List(Of DzienPracy)
            _Dni.Add(Dzien)
        End Sub

        ''' <summary>One working-time zone of one day.</summary>
        Public Structure DzienPracy
            Public PracID As Integer
            Public Prac_Identyfikator As String
            Public Prac_Imie As String
            Public Prac_Nazwisko As String
            Public Data As Date
            Public GodzinaOd As String
            Public GodzinaDo As String
            Public StrefaPracy As String
            Public Typ_DniaPracy As _Typ_DniaPracy
            Public OdbiorNadgodzin As String

            ''' <summary>The readers name the day types Praca/Wolne/Swięto, the grid Przepracowany/Wolny/Sobota.</summary>
            Public Enum _Typ_DniaPracy
                ''' <summary>
                ''' The paired names have the same value and compare as equal: Praca equals
                ''' Przepracowany, Wolne equals Wolny, and Swięto equals Sobota.
                ''' </summary>
                Praca = 0
                Przepracowany = 0
                Wolne = 1
                Wolny = 1
                Swięto = 2
                Sobota = 2
            End Enum
        End Structure
    End Structure

    Public Structure NieObecnosci_Class
        Private _Lista As List(Of NieObecnosc)

        Public ReadOnly Property NieObecnosci As List(Of NieObecnosc)
            Get
                ' As with DniPracy, adding to the returned list while _Lista is Nothing is lost.
                Return If(_Lista, New List(Of NieObecnosc))
            End Get
        End Property

        Public Sub NieObecnosci_AddNew(Element As NieObecnosc)
            If _Lista Is Nothing Then _Lista = New List(Of NieObecnosc)
            _Lista.Add(Element)
        End Sub

        Public Structure NieObecnosc
            Public PracID As Integer
            Public Prac_Identyfikator As String
            Public Prac_Imie As String
            Public Prac_Nazwisko As String
            Public Rodzaj_NieObecnosc As String
            Public DataOd As Date
            Public DataDo As Date
        End Structure
    End Structure

    Public Structure DodatkiPlacowe_Class
        Private _Lista As List(Of DodatekPlacowy)

        Public ReadOnly Property DodatkiPlacowe As List(Of DodatekPlacowy)
            Get
                ' Same rule: add through DodatkiPlacowe_AddNew.
                Return If(_Lista, New List(Of DodatekPlacowy))
            End Get
        End Property

        Public Sub DodatkiPlacowe_AddNew(Element As DodatekPlacowy)
            If _Lista Is Nothing Then _Lista = New List(Of DodatekPlacowy)
            _Lista.Add(Element)
        End Sub

        Public Structure DodatekPlacowy
            Public PracID As Integer
            Public Prac_Identyfikator As String
            Public Prac_Imie As String
            Public Prac_Nazwisko As String
            Public Wyplacaj_DataOd As Date
            Public Wyplacaj_DataDo As Date
            Public Wyplacaj_Na_Liscie As String
            Public Dodatek_Akronim As String
            Public Dodatek_Nazwa As String
            ''' <summary>Numbers and text (the readers call Replace on it), so text.</summary>
            Public Wartosc_1 As String
            Public Wartosc_2 As String
        End Structure
    End Structure

    Public Structure AtrybutyPlacowe_Class
        Private _Lista As List(Of AtrybutPlacowy)

        Public ReadOnly Property AtrybutyPlacowe As List(Of AtrybutPlacowy)
            Get
                ' Same rule: add through AtrybutyPlacowe_AddNew or AtrybutyPlacowe_Dopisz_Wartosc.
                Return If(_Lista, New List(Of AtrybutPlacowy))
            End Get
        End Property

        Public Sub AtrybutyPlacowe_AddNew(Element As AtrybutPlacowy)
            If _Lista Is Nothing Then _Lista = New List(Of AtrybutPlacowy)
            _Lista.Add(Element)
        End Sub

        ''' <summary>
        ''' Adds the value into the entry of the same employee, attribute and period (rounded to two places when
        ''' Zaokraglaj), else adds the item.
        ''' </summary>
        Public Sub AtrybutyPlacowe_Dopisz_Wartosc(Element As AtrybutPlacowy, Zaokraglaj As Boolean)
            ' With no list yet, the element goes straight to AtrybutyPlacowe_AddNew.
            If _Lista IsNot Nothing Then
                For i As Integer = 0 To _Lista.Count - 1
                    Dim A As AtrybutPlacowy = _Lista(i)
                    ' The match key is the identifier, surname, first name, attribute name and
                    ' both dates. PracID and Atrybut_Opis are not compared, and only the first
                    ' match receives the sum.
                    If A.Prac_Identyfikator = Element.Prac_Identyfikator AndAlso A.Prac_Nazwisko = Element.Prac_Nazwisko AndAlso A.Prac_Imie = Element.Prac_Imie AndAlso
                        A.Atrybut_Nazwa = Element.Atrybut_Nazwa AndAlso A.Wyplacaj_DataOd = Element.Wyplacaj_DataOd AndAlso A.Wyplacaj_DataDo = Element.Wyplacaj_DataDo Then
                        ' A is a copy of the list item, so the sum takes effect only once it is
                        ' written back below.
                        A.Wartosc += Element.Wartosc
                        ' Example: 1.0 plus 0.125 gives 1.125, which rounds to 1.13. An element
                        ' added as new, not merged, keeps its value unrounded.
                        If Zaokraglaj Then A.Wartosc = Math.Round(A.Wartosc, 2, MidpointRounding.AwayFromZero)
                        _Lista(i) = A
                        Exit Sub
                    End If
                Next
            End If
            ' Reached on the first element, or when no entry matches the key; the element is
            ' appended as it is.
            AtrybutyPlacowe_AddNew(Element)
        End Sub

        Public Structure AtrybutPlacowy
            Public PracID As Integer
            Public Prac_Identyfikator As String
            Public Prac_Imie As String
            Public Prac_Nazwisko As String
            Public Wyplacaj_DataOd As Date
            Public Wyplacaj_DataDo As Date
            Public Atrybut_Nazwa As String
            Public Atrybut_Opis As String
            Public Wartosc As Double
        End Structure
    End Structure

End Module
