' Changing the company selection rebuilds the shared SQL connection against the chosen catalog and
' resets the shared command object. It then refills the payroll-list combo with active document
' definitions of class 600. Picking a list entry saves its text through the registry helper unless
' the form is still loading.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports ICDNBase.BazaSys
Imports ICDNBase.KADRY.TKLIENT_PLUS
Imports ICDNBase.DEF
Imports ICDNBase.KADRY
Imports ICDNBase.WYPLATY
Imports ICDNBase.STRUMIENIE

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Wymagane przez Projektanta formularzy systemu Windows

    Private Sub TSCB_Wielofirmowosc_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The catalog comes from the selected item's value. With integrated security off, the user
        ' id and password are appended instead.
        Dim Server_Connect As String = "Data Source=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer & ";Initial Catalog=" + TSCB_Wielofirmowosc.SelectedItem.value + ";" + IIf(JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_User & ";password=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Haslo).ToString
        ' Any error closing the previous connection (for example, when none exists yet) is
        ' swallowed so the switch continues.
        Try
            Connection_Baza.Close()
        Catch ex As Exception

        End Try
        Connection_Baza = New SqlConnection(Server_Connect)
        Connection_Baza.Open()
        ' The command is recreated with a 15-second timeout so later queries use the new catalog.
        Tabela_WykonajPolecenie_Baza_Command = New SqlCommand
        Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
        Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
        Tabeal_STAT()
        Tabeal_Komunikaty("")

        ComboBox_Lista.Items.Clear()
        ' The blank first entry lets the user choose no list.
        ComboBox_Lista.Items.Add("")
        Dim Tabela As DataTable = Tabela_Select("DDf_Symbol", "CDN.DokDefinicje", " DDf_Nieaktywna = 0 and (DDf_Klasa = 600)  ", "", False, 0)
        For Each Wiersz_Definicji As DataRow In Tabela.Rows
            ComboBox_Lista.Items.Add(Wiersz_Definicji("DDf_Symbol"))
        Next
    End Sub


    Private Sub ComboBox_Lista_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Lista.SelectedIndexChanged
        ' This skip stops selections made while loading from overwriting the saved value.
        If _Load = True Then Exit Sub
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Lista Płac", ComboBox_Lista.Text, False)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base form is disposed even if component disposal throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
