Namespace My

    Partial Friend Class MyApplication

        ''' <summary>Form1 is the program's main window.</summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_Import_KiP_Kierowcy.Form1
        End Sub

    End Class

End Namespace
