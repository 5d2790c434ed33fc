Imports System.Globalization

Public Module Module_JK_Funkcje

    ''' <summary>Does nothing: marks a branch that is empty on purpose.</summary>
    Public Sub oo()
    End Sub

    ''' <summary>Shows the busy cursor while the program works (True) and the normal one after (False).</summary>
    Public Sub JK_Powiedz(Pracuje As Boolean)
        Cursor.Current = If(Pracuje, Cursors.WaitCursor, Cursors.Default)
        Application.UseWaitCursor = Pracuje
    End Sub

    Private ReadOnly Formaty_Dat As String() = {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss", "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss",
        "yyyy.MM.dd", "dd-MM-yyyy", "dd/MM/yyyy", "yyyy/MM/dd", "MM.yyyy", "yyyy-MM", "yyyy.MM"}

    ''' <summary>The date in Tekst read with Format, or with the usual Polish and ISO formats when Format is empty; Nothing when it isn't a date.</summary>
    Public Function JK_Data_Parse(Tekst As String, Format As String) As Date?
        Dim Wynik As Date
        Dim Formaty As String() = If(Format <> "", {Format}, Formaty_Dat)
        If Date.TryParseExact(Tekst.Trim, Formaty, CultureInfo.InvariantCulture, DateTimeStyles.None, Wynik) Then Return Wynik
        If Format = "" AndAlso Date.TryParse(Tekst.Trim, CultureInfo.CurrentCulture, DateTimeStyles.None, Wynik) Then Return Wynik
        Return Nothing
    End Function

    ''' <summary>Splits Tekst on the whole Separator text.</summary>
    Public Function JK_Split(Tekst As String, Separator As String, Opcje As StringSplitOptions) As String()
        Return Tekst.Split({Separator}, Opcje)
    End Function

    ''' <summary>A number of hours as "HH:mm", e.g. 7.5 gives "07:30".</summary>
    Public Function Liczba_Godzin_na_HH_mm(Godziny As Double) As String
        Dim Minuty As Long = CLng(Math.Round(Godziny * 60, MidpointRounding.AwayFromZero))
        Return (Minuty \ 60).ToString("00") & ":" & (Minuty Mod 60).ToString("00")
    End Function

End Module
