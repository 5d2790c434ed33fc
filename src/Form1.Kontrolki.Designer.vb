Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Friend WithEvents RadioButton_Dodatki As System.Windows.Forms.RadioButton
    Friend WithEvents Label_Ostatnio As System.Windows.Forms.Label
    Public WithEvents DGV_Dane As System.Windows.Forms.DataGridView
    Friend WithEvents RB_Akronim As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Nazwisko As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Stawki As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Zestawienia As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Imie As System.Windows.Forms.RadioButton
    Friend WithEvents RB_SuperTacho As System.Windows.Forms.RadioButton
    Friend WithEvents RB_4Trans As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Mapowania As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Lista As System.Windows.Forms.ComboBox
    Friend WithEvents RB_Atrybuty As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Diety As System.Windows.Forms.RadioButton
    Friend WithEvents RB_TSR As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents RB_PESEL As System.Windows.Forms.RadioButton
End Class
