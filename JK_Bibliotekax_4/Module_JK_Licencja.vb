''' <summary>
''' The licence state. No licence can be verified here, so the program runs as the demo: reading works, writing to
''' Optima is refused.
''' </summary>
Public Module Module_JK_Licencja

    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_WersjaNr As String = ""

End Module
