Imports System.IO

Public Module Module_LOG

    ''' <summary>
    ''' Appends a dated line to the log file Plik (LOG_yyyy-MM-dd.txt when empty) in the folder held by the registry
    ''' setting Ustawienie, or in the user's application data folder when that is empty.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(Tekst As String, Plik As String, Ustawienie As String)
        Try
            Dim Folder As String = JK_Rejestry.Rejestr_Odczytaj(Ustawienie, False)
            If Folder.Trim = "" Then Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "JK", "LOG")
            Directory.CreateDirectory(Folder)
            If Plik = "" Then Plik = "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt"
            File.AppendAllText(Path.Combine(Folder, Plik), Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & Tekst & Environment.NewLine)
        Catch ex As Exception
            JK_Module1._Bledy_Ostatni_Komunikat = ex.Message
        End Try
    End Sub

End Module

Public Module JK_Reduktor_Pamieci

    ''' <summary>Frees what the Optima objects of a finished record left behind.</summary>
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

End Module

Public Module JK_Module1

    ''' <summary>The text of the last error the library met.</summary>
    Public _Bledy_Ostatni_Komunikat As String = ""

End Module
