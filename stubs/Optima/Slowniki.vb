' Stand-in for Optima's COM libraries.
' Dictionary objects (pay component types, document definitions) and a history entry's source.
Imports CDNBase

Namespace CDNPlcfg

   ''' <summary>A pay component type (CDN.TypWyplata).</summary>
   Public Class TypSkladnika

      Public ReadOnly Property ID As Integer
      Public ReadOnly Property Nazwa As String

      Friend Sub New(w As DataRow)
         ID = Baza.Pole(Of Integer)(w, "TWP_TwpId")
         Nazwa = Baza.Pole(Of String)(w, "TWP_Nazwa")
      End Sub

   End Class

End Namespace

Namespace CDNHeal

   ''' <summary>A document definition (CDN.DokDefinicje), e.g. a payroll list.</summary>
   Public Class DefinicjaDokumentu

      Public ReadOnly Property ID As Integer
      Public ReadOnly Property Symbol As String

      Friend Sub New(w As DataRow)
         ID = Baza.Pole(Of Integer)(w, "DDf_DDfID")
         Symbol = Baza.Pole(Of String)(w, "DDf_Symbol")
      End Sub

   End Class

End Namespace

Namespace CDNWypb

   ''' <summary>Where a pay component history entry comes from: its type (DOH_TwpId).</summary>
   Public Class WypZrodloExt

      Private ReadOnly _wlasciciel As Rekord
      Friend TwpId As Integer
      Private _typ As CDNPlcfg.TypSkladnika

      Friend Sub New(wlasciciel As Rekord, twpId As Integer)
         _wlasciciel = wlasciciel
         Me.TwpId = twpId
      End Sub

      Public Property TypSkladnika As CDNPlcfg.TypSkladnika
         Get
            If _typ Is Nothing AndAlso TwpId <> 0 AndAlso _wlasciciel.Sesja IsNot Nothing Then
               Dim typy As ClientCollectionClass = CType(_wlasciciel.Sesja.CreateObject("CDNPlcfg.TypySkladnikow"), ClientCollectionClass)
               _typ = CType(typy("TWP_TwpId = " & TwpId), CDNPlcfg.TypSkladnika)
            End If
            Return _typ
         End Get
         Set(value As CDNPlcfg.TypSkladnika)
            _typ = value
            _wlasciciel.Ustaw(TwpId, If(value Is Nothing, 0, value.ID))
         End Set
      End Property

   End Class

End Namespace
