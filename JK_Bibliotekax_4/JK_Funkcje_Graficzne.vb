''' <summary>
''' Look of the message dialog (JK_Komunikat): background, icon and button icon.
''' </summary>
Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Biały = 0
        Blad = 1
        Informacja = 2
        Pytanie = 3
        Zielony = 4
        Szare_Z_Linia = 5
    End Enum

    Public Enum _Ikona
        Brak = 0
        Informacja = 1
        Information = 1
        Uwaga = 2
        Pytanie = 3
        Blad = 20
        Błąd = 20
        Error_Komunikat = 21
    End Enum

    Public Enum _Button_Ikona
        Brak = 0
        OK = 1
        Okej = 2
    End Enum

    ''' <summary>Background colour of a dialog for a _Tlo value.</summary>
    Public Function Kolor_Tla(Tlo As _Tlo) As Color
        Select Case Tlo
            Case _Tlo.Blad : Return Color.FromArgb(255, 228, 225)
            Case _Tlo.Informacja : Return Color.FromArgb(225, 238, 255)
            Case _Tlo.Pytanie : Return Color.FromArgb(255, 250, 215)
            Case _Tlo.Zielony : Return Color.FromArgb(225, 250, 225)
            Case _Tlo.Szare_Z_Linia : Return Color.FromArgb(238, 238, 238)
            Case Else : Return Color.White
        End Select
    End Function

    ''' <summary>System icon for an _Ikona value; Nothing when none.</summary>
    Public Function Ikona_Systemowa(Ikona As _Ikona) As Icon
        Select Case Ikona
            Case _Ikona.Informacja : Return SystemIcons.Information
            Case _Ikona.Uwaga : Return SystemIcons.Warning
            Case _Ikona.Pytanie : Return SystemIcons.Question
            Case _Ikona.Blad, _Ikona.Error_Komunikat : Return SystemIcons.Error
            Case Else : Return Nothing
        End Select
    End Function

End Module
