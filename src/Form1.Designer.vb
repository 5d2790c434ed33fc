Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Plik = New System.Windows.Forms.Button()
        Me.RadioButton_Czas = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Nieobecnosci = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Dodatki = New System.Windows.Forms.RadioButton()
        Me.Label_Ostatnio = New System.Windows.Forms.Label()
        Me.DGV_Dane = New System.Windows.Forms.DataGridView()
        Me.RB_SuperTacho = New System.Windows.Forms.RadioButton()
        Me.RB_4Trans = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Zestawienia = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Stawki = New System.Windows.Forms.RadioButton()
        Me.RB_Imie = New System.Windows.Forms.RadioButton()
        Me.RB_Akronim = New System.Windows.Forms.RadioButton()
        Me.RB_Nazwisko = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RB_TSR = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RB_Diety = New System.Windows.Forms.RadioButton()
        Me.RB_Atrybuty = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox_Lista = New System.Windows.Forms.ComboBox()
        Me.Button_Mapowania = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RB_PESEL = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DGV_Dane, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(22, 22)
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(6, 19)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(570, 42)
        Me.TextBox1.TabIndex = 86
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.txt"
        Me.OpenFileDialog1.Filter = "Plik TXT|*.txt|Wszystkie pliki|*.*"
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(540, 599)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(174, 49)
        Me.Button_Zapisz.TabIndex = 83
        Me.Button_Zapisz.Text = "Rozpocznij import"
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Plik
        '
        Me.Button_Plik.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Plik.BackgroundImage = CType(resources.GetObject("Button_Plik.BackgroundImage"), System.Drawing.Image)
        Me.Button_Plik.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Plik.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Plik.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Plik.Image = CType(resources.GetObject("Button_Plik.Image"), System.Drawing.Image)
        Me.Button_Plik.Location = New System.Drawing.Point(582, 19)
        Me.Button_Plik.Name = "Button_Plik"
        Me.Button_Plik.Size = New System.Drawing.Size(114, 42)
        Me.Button_Plik.TabIndex = 2
        Me.Button_Plik.Text = "Wskaż plik"
        Me.Button_Plik.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Plik.UseVisualStyleBackColor = True
        '
        'RadioButton_Czas
        '
        Me.RadioButton_Czas.AutoSize = True
        Me.RadioButton_Czas.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Czas.Checked = True
        Me.RadioButton_Czas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Czas.Location = New System.Drawing.Point(24, 19)
        Me.RadioButton_Czas.Name = "RadioButton_Czas"
        Me.RadioButton_Czas.Size = New System.Drawing.Size(76, 17)
        Me.RadioButton_Czas.TabIndex = 88
        Me.RadioButton_Czas.TabStop = True
        Me.RadioButton_Czas.Text = "Czas pracy"
        Me.RadioButton_Czas.UseVisualStyleBackColor = False
        '
        'RadioButton_Nieobecnosci
        '
        Me.RadioButton_Nieobecnosci.AutoSize = True
        Me.RadioButton_Nieobecnosci.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Nieobecnosci.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Nieobecnosci.Location = New System.Drawing.Point(195, 19)
        Me.RadioButton_Nieobecnosci.Name = "RadioButton_Nieobecnosci"
        Me.RadioButton_Nieobecnosci.Size = New System.Drawing.Size(89, 17)
        Me.RadioButton_Nieobecnosci.TabIndex = 89
        Me.RadioButton_Nieobecnosci.Text = "Nieobecności"
        Me.RadioButton_Nieobecnosci.UseVisualStyleBackColor = False
        '
        'RadioButton_Dodatki
        '
        Me.RadioButton_Dodatki.AutoSize = True
        Me.RadioButton_Dodatki.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Dodatki.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Dodatki.Location = New System.Drawing.Point(364, 42)
        Me.RadioButton_Dodatki.Name = "RadioButton_Dodatki"
        Me.RadioButton_Dodatki.Size = New System.Drawing.Size(106, 17)
        Me.RadioButton_Dodatki.TabIndex = 90
        Me.RadioButton_Dodatki.Text = "Dodatki płacowe"
        Me.RadioButton_Dodatki.UseVisualStyleBackColor = False
        '
        'Label_Ostatnio
        '
        Me.Label_Ostatnio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Ostatnio.BackColor = System.Drawing.Color.Transparent
        Me.Label_Ostatnio.Location = New System.Drawing.Point(132, 596)
        Me.Label_Ostatnio.Name = "Label_Ostatnio"
        Me.Label_Ostatnio.Size = New System.Drawing.Size(402, 52)
        Me.Label_Ostatnio.TabIndex = 93
        Me.Label_Ostatnio.Text = "brak błędów"
        Me.Label_Ostatnio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DGV_Dane
        '
        Me.DGV_Dane.AccessibleName = ""
        Me.DGV_Dane.AllowUserToAddRows = False
        Me.DGV_Dane.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Dane.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_Dane.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Dane.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DGV_Dane.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.DGV_Dane.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DGV_Dane.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightSkyBlue
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Orange
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Dane.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_Dane.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Dane.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Dane.EnableHeadersVisualStyles = False
        Me.DGV_Dane.GridColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_Dane.Location = New System.Drawing.Point(6, 19)
        Me.DGV_Dane.MultiSelect = False
        Me.DGV_Dane.Name = "DGV_Dane"
        Me.DGV_Dane.ReadOnly = True
        Me.DGV_Dane.RowHeadersVisible = False
        Me.DGV_Dane.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Dane.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_Dane.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Dane.RowTemplate.Height = 18
        Me.DGV_Dane.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Dane.Size = New System.Drawing.Size(690, 274)
        Me.DGV_Dane.TabIndex = 87
        '
        'RB_SuperTacho
        '
        Me.RB_SuperTacho.AutoSize = True
        Me.RB_SuperTacho.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_SuperTacho.Location = New System.Drawing.Point(136, 19)
        Me.RB_SuperTacho.Name = "RB_SuperTacho"
        Me.RB_SuperTacho.Size = New System.Drawing.Size(83, 17)
        Me.RB_SuperTacho.TabIndex = 1
        Me.RB_SuperTacho.Text = "SuperTacho"
        Me.RB_SuperTacho.UseVisualStyleBackColor = True
        '
        'RB_4Trans
        '
        Me.RB_4Trans.AutoSize = True
        Me.RB_4Trans.Checked = True
        Me.RB_4Trans.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_4Trans.Location = New System.Drawing.Point(39, 19)
        Me.RB_4Trans.Name = "RB_4Trans"
        Me.RB_4Trans.Size = New System.Drawing.Size(57, 17)
        Me.RB_4Trans.TabIndex = 0
        Me.RB_4Trans.TabStop = True
        Me.RB_4Trans.Text = "4Trans"
        Me.RB_4Trans.UseVisualStyleBackColor = True
        '
        'RadioButton_Zestawienia
        '
        Me.RadioButton_Zestawienia.AutoSize = True
        Me.RadioButton_Zestawienia.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Zestawienia.Enabled = False
        Me.RadioButton_Zestawienia.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Zestawienia.Location = New System.Drawing.Point(24, 42)
        Me.RadioButton_Zestawienia.Name = "RadioButton_Zestawienia"
        Me.RadioButton_Zestawienia.Size = New System.Drawing.Size(140, 17)
        Me.RadioButton_Zestawienia.TabIndex = 97
        Me.RadioButton_Zestawienia.Text = "Czas pracy (zestawienia)"
        Me.RadioButton_Zestawienia.UseVisualStyleBackColor = False
        '
        'RadioButton_Stawki
        '
        Me.RadioButton_Stawki.AutoSize = True
        Me.RadioButton_Stawki.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Stawki.Enabled = False
        Me.RadioButton_Stawki.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Stawki.Location = New System.Drawing.Point(195, 42)
        Me.RadioButton_Stawki.Name = "RadioButton_Stawki"
        Me.RadioButton_Stawki.Size = New System.Drawing.Size(135, 17)
        Me.RadioButton_Stawki.TabIndex = 96
        Me.RadioButton_Stawki.Text = "Stawki zaszeregowania"
        Me.RadioButton_Stawki.UseVisualStyleBackColor = False
        '
        'RB_Imie
        '
        Me.RB_Imie.AutoSize = True
        Me.RB_Imie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_Imie.Location = New System.Drawing.Point(222, 19)
        Me.RB_Imie.Name = "RB_Imie"
        Me.RB_Imie.Size = New System.Drawing.Size(108, 17)
        Me.RB_Imie.TabIndex = 2
        Me.RB_Imie.Text = "imienia i nazwiska"
        Me.RB_Imie.UseVisualStyleBackColor = True
        '
        'RB_Akronim
        '
        Me.RB_Akronim.AutoSize = True
        Me.RB_Akronim.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_Akronim.Location = New System.Drawing.Point(509, 19)
        Me.RB_Akronim.Name = "RB_Akronim"
        Me.RB_Akronim.Size = New System.Drawing.Size(67, 17)
        Me.RB_Akronim.TabIndex = 1
        Me.RB_Akronim.Text = "akronimu"
        Me.RB_Akronim.UseVisualStyleBackColor = True
        '
        'RB_Nazwisko
        '
        Me.RB_Nazwisko.AutoSize = True
        Me.RB_Nazwisko.Checked = True
        Me.RB_Nazwisko.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_Nazwisko.Location = New System.Drawing.Point(56, 19)
        Me.RB_Nazwisko.Name = "RB_Nazwisko"
        Me.RB_Nazwisko.Size = New System.Drawing.Size(108, 17)
        Me.RB_Nazwisko.TabIndex = 0
        Me.RB_Nazwisko.TabStop = True
        Me.RB_Nazwisko.Text = "nazwiska i imienia"
        Me.RB_Nazwisko.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.RB_TSR)
        Me.GroupBox2.Controls.Add(Me.RB_SuperTacho)
        Me.GroupBox2.Controls.Add(Me.RB_4Trans)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Location = New System.Drawing.Point(12, 35)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(702, 49)
        Me.GroupBox2.TabIndex = 100
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Źródło danych"
        '
        'RB_TSR
        '
        Me.RB_TSR.AutoSize = True
        Me.RB_TSR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_TSR.Location = New System.Drawing.Point(247, 19)
        Me.RB_TSR.Name = "RB_TSR"
        Me.RB_TSR.Size = New System.Drawing.Size(46, 17)
        Me.RB_TSR.TabIndex = 2
        Me.RB_TSR.Text = "TSR"
        Me.ToolTip1.SetToolTip(Me.RB_TSR, "Transportowe Systemy Rozliczeniowe")
        Me.RB_TSR.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.RB_Diety)
        Me.GroupBox3.Controls.Add(Me.RB_Atrybuty)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.ComboBox_Lista)
        Me.GroupBox3.Controls.Add(Me.RadioButton_Zestawienia)
        Me.GroupBox3.Controls.Add(Me.RadioButton_Czas)
        Me.GroupBox3.Controls.Add(Me.RadioButton_Stawki)
        Me.GroupBox3.Controls.Add(Me.RadioButton_Nieobecnosci)
        Me.GroupBox3.Controls.Add(Me.RadioButton_Dodatki)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox3.Location = New System.Drawing.Point(12, 90)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(702, 71)
        Me.GroupBox3.TabIndex = 101
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Wskaż co będzie importowane"
        '
        'RB_Diety
        '
        Me.RB_Diety.AutoSize = True
        Me.RB_Diety.BackColor = System.Drawing.Color.Transparent
        Me.RB_Diety.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_Diety.Location = New System.Drawing.Point(495, 19)
        Me.RB_Diety.Name = "RB_Diety"
        Me.RB_Diety.Size = New System.Drawing.Size(102, 17)
        Me.RB_Diety.TabIndex = 101
        Me.RB_Diety.Text = "Diety kierowców"
        Me.RB_Diety.UseVisualStyleBackColor = False
        '
        'RB_Atrybuty
        '
        Me.RB_Atrybuty.AutoSize = True
        Me.RB_Atrybuty.BackColor = System.Drawing.Color.Transparent
        Me.RB_Atrybuty.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_Atrybuty.Location = New System.Drawing.Point(364, 19)
        Me.RB_Atrybuty.Name = "RB_Atrybuty"
        Me.RB_Atrybuty.Size = New System.Drawing.Size(62, 17)
        Me.RB_Atrybuty.TabIndex = 100
        Me.RB_Atrybuty.Text = "Atrybuty"
        Me.RB_Atrybuty.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(492, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 99
        Me.Label1.Text = "wypłacaj na liście:"
        '
        'ComboBox_Lista
        '
        Me.ComboBox_Lista.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Lista.Enabled = False
        Me.ComboBox_Lista.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Lista.FormattingEnabled = True
        Me.ComboBox_Lista.Location = New System.Drawing.Point(592, 41)
        Me.ComboBox_Lista.Name = "ComboBox_Lista"
        Me.ComboBox_Lista.Size = New System.Drawing.Size(90, 21)
        Me.ComboBox_Lista.TabIndex = 98
        '
        'Button_Mapowania
        '
        Me.Button_Mapowania.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Mapowania.BackgroundImage = CType(resources.GetObject("Button_Mapowania.BackgroundImage"), System.Drawing.Image)
        Me.Button_Mapowania.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Mapowania.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Mapowania.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Mapowania.Location = New System.Drawing.Point(12, 599)
        Me.Button_Mapowania.Name = "Button_Mapowania"
        Me.Button_Mapowania.Size = New System.Drawing.Size(114, 49)
        Me.Button_Mapowania.TabIndex = 87
        Me.Button_Mapowania.Text = "Ustawienie mapowania"
        Me.Button_Mapowania.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Mapowania.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.Button_Plik)
        Me.GroupBox5.Controls.Add(Me.TextBox1)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox5.Location = New System.Drawing.Point(12, 215)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(702, 73)
        Me.GroupBox5.TabIndex = 103
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Plik do importu "
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox6.Controls.Add(Me.RB_PESEL)
        Me.GroupBox6.Controls.Add(Me.RB_Imie)
        Me.GroupBox6.Controls.Add(Me.RB_Nazwisko)
        Me.GroupBox6.Controls.Add(Me.RB_Akronim)
        Me.GroupBox6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox6.Location = New System.Drawing.Point(12, 167)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(702, 42)
        Me.GroupBox6.TabIndex = 104
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Identyfikacja na podstawie:"
        '
        'RB_PESEL
        '
        Me.RB_PESEL.AutoSize = True
        Me.RB_PESEL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RB_PESEL.Location = New System.Drawing.Point(396, 19)
        Me.RB_PESEL.Name = "RB_PESEL"
        Me.RB_PESEL.Size = New System.Drawing.Size(58, 17)
        Me.RB_PESEL.TabIndex = 3
        Me.RB_PESEL.Text = "pesel-u"
        Me.RB_PESEL.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.DGV_Dane)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Location = New System.Drawing.Point(12, 294)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(702, 299)
        Me.GroupBox1.TabIndex = 105
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Wynik importu danych"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(726, 686)
        Me.Controls.Add(Me.Button_Mapowania)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label_Ostatnio)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(732, 692)
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Import KiP Kierowcy"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Label_Ostatnio, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.Controls.SetChildIndex(Me.GroupBox3, 0)
        Me.Controls.SetChildIndex(Me.GroupBox5, 0)
        Me.Controls.SetChildIndex(Me.GroupBox6, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.Button_Mapowania, 0)
        CType(Me.DGV_Dane, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button_Plik As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RadioButton_Czas As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Nieobecnosci As System.Windows.Forms.RadioButton
End Class
