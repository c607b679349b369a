Partial Class frmXRCreate
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtCustomer_4 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCustomer_3 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.txtCustomer_2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCustomer_8 = New System.Windows.Forms.TextBox()
        Me.txtCustomer_7 = New System.Windows.Forms.TextBox()
        Me.txtCustomer_6 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCustomer_5 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCustomer_1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCustomer_0 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtRechData_9 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtRechData_4 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtRechData_2 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtRechData_6 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtRechData_8 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRechData_5 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtRechData_7 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtRechData_3 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtRechData_1 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtRechData_0 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblSum_2 = New System.Windows.Forms.Label()
        Me.lblSum_4 = New System.Windows.Forms.Label()
        Me.lblSum_1 = New System.Windows.Forms.Label()
        Me.lblSum_3 = New System.Windows.Forms.Label()
        Me.lblSum_0 = New System.Windows.Forms.Label()
        Me.chkNetto = New System.Windows.Forms.CheckBox()
        Me.cmbEinheit_4 = New System.Windows.Forms.ComboBox()
        Me.txtArtText_4 = New System.Windows.Forms.TextBox()
        Me.txtRabatt_4 = New System.Windows.Forms.TextBox()
        Me.txtSteuer_4 = New System.Windows.Forms.TextBox()
        Me.txtPreis_4 = New System.Windows.Forms.TextBox()
        Me.txtArtBez_4 = New System.Windows.Forms.TextBox()
        Me.txtArtNr_4 = New System.Windows.Forms.TextBox()
        Me.txtMenge_4 = New System.Windows.Forms.TextBox()
        Me.cmbEinheit_3 = New System.Windows.Forms.ComboBox()
        Me.txtArtText_3 = New System.Windows.Forms.TextBox()
        Me.txtRabatt_3 = New System.Windows.Forms.TextBox()
        Me.txtSteuer_3 = New System.Windows.Forms.TextBox()
        Me.txtPreis_3 = New System.Windows.Forms.TextBox()
        Me.txtArtBez_3 = New System.Windows.Forms.TextBox()
        Me.txtArtNr_3 = New System.Windows.Forms.TextBox()
        Me.txtMenge_3 = New System.Windows.Forms.TextBox()
        Me.cmbEinheit_2 = New System.Windows.Forms.ComboBox()
        Me.txtArtText_2 = New System.Windows.Forms.TextBox()
        Me.txtRabatt_2 = New System.Windows.Forms.TextBox()
        Me.txtSteuer_2 = New System.Windows.Forms.TextBox()
        Me.txtPreis_2 = New System.Windows.Forms.TextBox()
        Me.txtArtBez_2 = New System.Windows.Forms.TextBox()
        Me.txtArtNr_2 = New System.Windows.Forms.TextBox()
        Me.txtMenge_2 = New System.Windows.Forms.TextBox()
        Me.cmbEinheit_1 = New System.Windows.Forms.ComboBox()
        Me.txtArtText_1 = New System.Windows.Forms.TextBox()
        Me.txtRabatt_1 = New System.Windows.Forms.TextBox()
        Me.txtSteuer_1 = New System.Windows.Forms.TextBox()
        Me.txtPreis_1 = New System.Windows.Forms.TextBox()
        Me.txtArtBez_1 = New System.Windows.Forms.TextBox()
        Me.txtArtNr_1 = New System.Windows.Forms.TextBox()
        Me.txtMenge_1 = New System.Windows.Forms.TextBox()
        Me.cmbEinheit_0 = New System.Windows.Forms.ComboBox()
        Me.txtArtText_0 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtRabatt_0 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtSteuer_0 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtPreis_0 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtArtBez_0 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtArtNr_0 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtMenge_0 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Check2_1 = New System.Windows.Forms.CheckBox()
        Me.txtNachlassUSt_1 = New System.Windows.Forms.TextBox()
        Me.txtNachlassGrund_1 = New System.Windows.Forms.TextBox()
        Me.txtNachlassProz_1 = New System.Windows.Forms.TextBox()
        Me.Check2_0 = New System.Windows.Forms.CheckBox()
        Me.txtNachlassUSt_0 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtNachlassGrund_0 = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtNachlassProz_0 = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.cmdAttach_1 = New System.Windows.Forms.Button()
        Me.txtAnlageText_1 = New System.Windows.Forms.TextBox()
        Me.txtAnlage_1 = New System.Windows.Forms.TextBox()
        Me.cmdAttach_0 = New System.Windows.Forms.Button()
        Me.txtAnlageText_0 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtAnlage_0 = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtZahlung_5 = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtZahlung_6 = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtZahlung_7 = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtZahlung_8 = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtZahlung_4 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtZahlung_3 = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtZahlung_2 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtZahlung_1 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtZahlung_0 = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.chkZW_1 = New System.Windows.Forms.CheckBox()
        Me.chkZW_0 = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.txtSumme_3 = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.txtSumme_2 = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtSumme_1 = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtSumme_0 = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.CmbFormat = New System.Windows.Forms.ComboBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtCustomer_4)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_3)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_8)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_7)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_6)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_5)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtCustomer_0)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(507, 190)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Rechnungsempfänger"
        '
        'txtCustomer_4
        '
        Me.txtCustomer_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_4.Location = New System.Drawing.Point(102, 157)
        Me.txtCustomer_4.MaxLength = 100
        Me.txtCustomer_4.Name = "txtCustomer_4"
        Me.txtCustomer_4.Size = New System.Drawing.Size(396, 21)
        Me.txtCustomer_4.TabIndex = 16
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(5, 160)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "E-Mail:"
        '
        'txtCustomer_3
        '
        Me.txtCustomer_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_3.Location = New System.Drawing.Point(400, 130)
        Me.txtCustomer_3.MaxLength = 20
        Me.txtCustomer_3.Name = "txtCustomer_3"
        Me.txtCustomer_3.Size = New System.Drawing.Size(98, 21)
        Me.txtCustomer_3.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(303, 133)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Debitoren-Nr.:"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(249, 134)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(41, 17)
        Me.CheckBox1.TabIndex = 12
        Me.CheckBox1.Text = "EU"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Export EU (Innergemeinschaftliche Lieferung)")
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'txtCustomer_2
        '
        Me.txtCustomer_2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCustomer_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_2.Location = New System.Drawing.Point(102, 130)
        Me.txtCustomer_2.MaxLength = 20
        Me.txtCustomer_2.Name = "txtCustomer_2"
        Me.txtCustomer_2.Size = New System.Drawing.Size(141, 21)
        Me.txtCustomer_2.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(5, 133)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "USt.-Id.Nr.:"
        '
        'txtCustomer_8
        '
        Me.txtCustomer_8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_8.Location = New System.Drawing.Point(201, 104)
        Me.txtCustomer_8.MaxLength = 100
        Me.txtCustomer_8.Name = "txtCustomer_8"
        Me.txtCustomer_8.Size = New System.Drawing.Size(297, 21)
        Me.txtCustomer_8.TabIndex = 9
        '
        'txtCustomer_7
        '
        Me.txtCustomer_7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_7.Location = New System.Drawing.Point(139, 104)
        Me.txtCustomer_7.MaxLength = 8
        Me.txtCustomer_7.Name = "txtCustomer_7"
        Me.txtCustomer_7.Size = New System.Drawing.Size(56, 21)
        Me.txtCustomer_7.TabIndex = 8
        '
        'txtCustomer_6
        '
        Me.txtCustomer_6.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCustomer_6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_6.Location = New System.Drawing.Point(102, 104)
        Me.txtCustomer_6.MaxLength = 2
        Me.txtCustomer_6.Name = "txtCustomer_6"
        Me.txtCustomer_6.Size = New System.Drawing.Size(31, 21)
        Me.txtCustomer_6.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Land, Plz Ort:"
        '
        'txtCustomer_5
        '
        Me.txtCustomer_5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_5.Location = New System.Drawing.Point(102, 77)
        Me.txtCustomer_5.MaxLength = 100
        Me.txtCustomer_5.Name = "txtCustomer_5"
        Me.txtCustomer_5.Size = New System.Drawing.Size(396, 21)
        Me.txtCustomer_5.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(5, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Straße:"
        '
        'txtCustomer_1
        '
        Me.txtCustomer_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_1.Location = New System.Drawing.Point(102, 50)
        Me.txtCustomer_1.MaxLength = 100
        Me.txtCustomer_1.Name = "txtCustomer_1"
        Me.txtCustomer_1.Size = New System.Drawing.Size(396, 21)
        Me.txtCustomer_1.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Handelsname:"
        '
        'txtCustomer_0
        '
        Me.txtCustomer_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomer_0.Location = New System.Drawing.Point(102, 23)
        Me.txtCustomer_0.MaxLength = 100
        Me.txtCustomer_0.Name = "txtCustomer_0"
        Me.txtCustomer_0.Size = New System.Drawing.Size(396, 21)
        Me.txtCustomer_0.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name/Firma:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtRechData_9)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.txtRechData_4)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.txtRechData_2)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.txtRechData_6)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.txtRechData_8)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtRechData_5)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtRechData_7)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.txtRechData_3)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.txtRechData_1)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.txtRechData_0)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(534, 11)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(430, 190)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Rechnungsdaten"
        '
        'txtRechData_9
        '
        Me.txtRechData_9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_9.Location = New System.Drawing.Point(327, 104)
        Me.txtRechData_9.MaxLength = 20
        Me.txtRechData_9.Name = "txtRechData_9"
        Me.txtRechData_9.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_9.TabIndex = 24
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(237, 107)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(80, 13)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "Auftrags-Nr.:"
        '
        'txtRechData_4
        '
        Me.txtRechData_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_4.Location = New System.Drawing.Point(327, 77)
        Me.txtRechData_4.MaxLength = 100
        Me.txtRechData_4.Name = "txtRechData_4"
        Me.txtRechData_4.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_4.TabIndex = 22
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(237, 80)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(28, 13)
        Me.Label16.TabIndex = 21
        Me.Label16.Text = "bis:"
        '
        'txtRechData_2
        '
        Me.txtRechData_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_2.Location = New System.Drawing.Point(327, 50)
        Me.txtRechData_2.MaxLength = 10
        Me.txtRechData_2.Name = "txtRechData_2"
        Me.txtRechData_2.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_2.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(237, 53)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 13)
        Me.Label15.TabIndex = 19
        Me.Label15.Text = "Lieferdatum:"
        '
        'txtRechData_6
        '
        Me.txtRechData_6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_6.Location = New System.Drawing.Point(327, 26)
        Me.txtRechData_6.MaxLength = 20
        Me.txtRechData_6.Name = "txtRechData_6"
        Me.txtRechData_6.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_6.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(237, 29)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Bestell-Nr.:"
        '
        'txtRechData_8
        '
        Me.txtRechData_8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_8.Location = New System.Drawing.Point(120, 157)
        Me.txtRechData_8.MaxLength = 50
        Me.txtRechData_8.Name = "txtRechData_8"
        Me.txtRechData_8.Size = New System.Drawing.Size(300, 21)
        Me.txtRechData_8.TabIndex = 16
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(5, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(101, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Projektnummer:"
        '
        'txtRechData_5
        '
        Me.txtRechData_5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_5.Location = New System.Drawing.Point(120, 130)
        Me.txtRechData_5.MaxLength = 50
        Me.txtRechData_5.Name = "txtRechData_5"
        Me.txtRechData_5.Size = New System.Drawing.Size(300, 21)
        Me.txtRechData_5.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 133)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(98, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Käuferreferenz:"
        '
        'txtRechData_7
        '
        Me.txtRechData_7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_7.Location = New System.Drawing.Point(120, 104)
        Me.txtRechData_7.MaxLength = 10
        Me.txtRechData_7.Name = "txtRechData_7"
        Me.txtRechData_7.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_7.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(5, 107)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(90, 13)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Fälligkeit zum:"
        '
        'txtRechData_3
        '
        Me.txtRechData_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_3.Location = New System.Drawing.Point(120, 77)
        Me.txtRechData_3.MaxLength = 100
        Me.txtRechData_3.Name = "txtRechData_3"
        Me.txtRechData_3.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_3.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(5, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(109, 13)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Abrechnung vom:"
        '
        'txtRechData_1
        '
        Me.txtRechData_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_1.Location = New System.Drawing.Point(120, 50)
        Me.txtRechData_1.MaxLength = 10
        Me.txtRechData_1.Name = "txtRechData_1"
        Me.txtRechData_1.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_1.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(5, 53)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 13)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Rech.-Datum:"
        '
        'txtRechData_0
        '
        Me.txtRechData_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechData_0.Location = New System.Drawing.Point(120, 23)
        Me.txtRechData_0.MaxLength = 15
        Me.txtRechData_0.Name = "txtRechData_0"
        Me.txtRechData_0.Size = New System.Drawing.Size(93, 21)
        Me.txtRechData_0.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(5, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 13)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Rech-Nr.:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblSum_2)
        Me.GroupBox3.Controls.Add(Me.lblSum_4)
        Me.GroupBox3.Controls.Add(Me.lblSum_1)
        Me.GroupBox3.Controls.Add(Me.lblSum_3)
        Me.GroupBox3.Controls.Add(Me.lblSum_0)
        Me.GroupBox3.Controls.Add(Me.chkNetto)
        Me.GroupBox3.Controls.Add(Me.cmbEinheit_4)
        Me.GroupBox3.Controls.Add(Me.txtArtText_4)
        Me.GroupBox3.Controls.Add(Me.txtRabatt_4)
        Me.GroupBox3.Controls.Add(Me.txtSteuer_4)
        Me.GroupBox3.Controls.Add(Me.txtPreis_4)
        Me.GroupBox3.Controls.Add(Me.txtArtBez_4)
        Me.GroupBox3.Controls.Add(Me.txtArtNr_4)
        Me.GroupBox3.Controls.Add(Me.txtMenge_4)
        Me.GroupBox3.Controls.Add(Me.cmbEinheit_3)
        Me.GroupBox3.Controls.Add(Me.txtArtText_3)
        Me.GroupBox3.Controls.Add(Me.txtRabatt_3)
        Me.GroupBox3.Controls.Add(Me.txtSteuer_3)
        Me.GroupBox3.Controls.Add(Me.txtPreis_3)
        Me.GroupBox3.Controls.Add(Me.txtArtBez_3)
        Me.GroupBox3.Controls.Add(Me.txtArtNr_3)
        Me.GroupBox3.Controls.Add(Me.txtMenge_3)
        Me.GroupBox3.Controls.Add(Me.cmbEinheit_2)
        Me.GroupBox3.Controls.Add(Me.txtArtText_2)
        Me.GroupBox3.Controls.Add(Me.txtRabatt_2)
        Me.GroupBox3.Controls.Add(Me.txtSteuer_2)
        Me.GroupBox3.Controls.Add(Me.txtPreis_2)
        Me.GroupBox3.Controls.Add(Me.txtArtBez_2)
        Me.GroupBox3.Controls.Add(Me.txtArtNr_2)
        Me.GroupBox3.Controls.Add(Me.txtMenge_2)
        Me.GroupBox3.Controls.Add(Me.cmbEinheit_1)
        Me.GroupBox3.Controls.Add(Me.txtArtText_1)
        Me.GroupBox3.Controls.Add(Me.txtRabatt_1)
        Me.GroupBox3.Controls.Add(Me.txtSteuer_1)
        Me.GroupBox3.Controls.Add(Me.txtPreis_1)
        Me.GroupBox3.Controls.Add(Me.txtArtBez_1)
        Me.GroupBox3.Controls.Add(Me.txtArtNr_1)
        Me.GroupBox3.Controls.Add(Me.txtMenge_1)
        Me.GroupBox3.Controls.Add(Me.cmbEinheit_0)
        Me.GroupBox3.Controls.Add(Me.txtArtText_0)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.txtRabatt_0)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.txtSteuer_0)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.txtPreis_0)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.txtArtBez_0)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.txtArtNr_0)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.txtMenge_0)
        Me.GroupBox3.Controls.Add(Me.Label24)
        Me.GroupBox3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 207)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(952, 201)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Rechnungspositionen"
        '
        'lblSum_2
        '
        Me.lblSum_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSum_2.Location = New System.Drawing.Point(698, 178)
        Me.lblSum_2.Name = "lblSum_2"
        Me.lblSum_2.Size = New System.Drawing.Size(117, 17)
        Me.lblSum_2.TabIndex = 54
        Me.lblSum_2.Text = "0,00"
        Me.lblSum_2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSum_4
        '
        Me.lblSum_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSum_4.Location = New System.Drawing.Point(676, 179)
        Me.lblSum_4.Name = "lblSum_4"
        Me.lblSum_4.Size = New System.Drawing.Size(16, 17)
        Me.lblSum_4.TabIndex = 53
        Me.lblSum_4.Text = "="
        Me.lblSum_4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSum_1
        '
        Me.lblSum_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSum_1.Location = New System.Drawing.Point(598, 177)
        Me.lblSum_1.Name = "lblSum_1"
        Me.lblSum_1.Size = New System.Drawing.Size(76, 17)
        Me.lblSum_1.TabIndex = 52
        Me.lblSum_1.Text = "0,00"
        Me.lblSum_1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSum_3
        '
        Me.lblSum_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSum_3.Location = New System.Drawing.Point(563, 178)
        Me.lblSum_3.Name = "lblSum_3"
        Me.lblSum_3.Size = New System.Drawing.Size(44, 17)
        Me.lblSum_3.TabIndex = 51
        Me.lblSum_3.Text = "./."
        Me.lblSum_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSum_0
        '
        Me.lblSum_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSum_0.Location = New System.Drawing.Point(398, 177)
        Me.lblSum_0.Name = "lblSum_0"
        Me.lblSum_0.Size = New System.Drawing.Size(76, 17)
        Me.lblSum_0.TabIndex = 50
        Me.lblSum_0.Text = "0,00"
        Me.lblSum_0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkNetto
        '
        Me.chkNetto.AutoSize = True
        Me.chkNetto.Checked = True
        Me.chkNetto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNetto.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNetto.Location = New System.Drawing.Point(8, 178)
        Me.chkNetto.Name = "chkNetto"
        Me.chkNetto.Size = New System.Drawing.Size(220, 17)
        Me.chkNetto.TabIndex = 49
        Me.chkNetto.Text = "Alle Preisangaben Netto zzgl. USt."
        Me.chkNetto.UseVisualStyleBackColor = True
        '
        'cmbEinheit_4
        '
        Me.cmbEinheit_4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEinheit_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEinheit_4.FormattingEnabled = True
        Me.cmbEinheit_4.Location = New System.Drawing.Point(484, 151)
        Me.cmbEinheit_4.Name = "cmbEinheit_4"
        Me.cmbEinheit_4.Size = New System.Drawing.Size(73, 21)
        Me.cmbEinheit_4.TabIndex = 45
        '
        'txtArtText_4
        '
        Me.txtArtText_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtText_4.Location = New System.Drawing.Point(680, 151)
        Me.txtArtText_4.MaxLength = 100
        Me.txtArtText_4.Name = "txtArtText_4"
        Me.txtArtText_4.Size = New System.Drawing.Size(262, 21)
        Me.txtArtText_4.TabIndex = 47
        '
        'txtRabatt_4
        '
        Me.txtRabatt_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRabatt_4.Location = New System.Drawing.Point(613, 151)
        Me.txtRabatt_4.MaxLength = 5
        Me.txtRabatt_4.Name = "txtRabatt_4"
        Me.txtRabatt_4.Size = New System.Drawing.Size(61, 21)
        Me.txtRabatt_4.TabIndex = 46
        Me.txtRabatt_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSteuer_4
        '
        Me.txtSteuer_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSteuer_4.Location = New System.Drawing.Point(563, 151)
        Me.txtSteuer_4.MaxLength = 5
        Me.txtSteuer_4.Name = "txtSteuer_4"
        Me.txtSteuer_4.Size = New System.Drawing.Size(44, 21)
        Me.txtSteuer_4.TabIndex = 45
        Me.txtSteuer_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPreis_4
        '
        Me.txtPreis_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPreis_4.Location = New System.Drawing.Point(397, 151)
        Me.txtPreis_4.MaxLength = 12
        Me.txtPreis_4.Name = "txtPreis_4"
        Me.txtPreis_4.Size = New System.Drawing.Size(77, 21)
        Me.txtPreis_4.TabIndex = 44
        Me.txtPreis_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtArtBez_4
        '
        Me.txtArtBez_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtBez_4.Location = New System.Drawing.Point(170, 151)
        Me.txtArtBez_4.MaxLength = 50
        Me.txtArtBez_4.Name = "txtArtBez_4"
        Me.txtArtBez_4.Size = New System.Drawing.Size(221, 21)
        Me.txtArtBez_4.TabIndex = 43
        '
        'txtArtNr_4
        '
        Me.txtArtNr_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtNr_4.Location = New System.Drawing.Point(80, 151)
        Me.txtArtNr_4.MaxLength = 15
        Me.txtArtNr_4.Name = "txtArtNr_4"
        Me.txtArtNr_4.Size = New System.Drawing.Size(84, 21)
        Me.txtArtNr_4.TabIndex = 42
        '
        'txtMenge_4
        '
        Me.txtMenge_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenge_4.Location = New System.Drawing.Point(6, 151)
        Me.txtMenge_4.MaxLength = 10
        Me.txtMenge_4.Name = "txtMenge_4"
        Me.txtMenge_4.Size = New System.Drawing.Size(68, 21)
        Me.txtMenge_4.TabIndex = 41
        Me.txtMenge_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmbEinheit_3
        '
        Me.cmbEinheit_3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEinheit_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEinheit_3.FormattingEnabled = True
        Me.cmbEinheit_3.Location = New System.Drawing.Point(484, 124)
        Me.cmbEinheit_3.Name = "cmbEinheit_3"
        Me.cmbEinheit_3.Size = New System.Drawing.Size(73, 21)
        Me.cmbEinheit_3.TabIndex = 37
        '
        'txtArtText_3
        '
        Me.txtArtText_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtText_3.Location = New System.Drawing.Point(680, 124)
        Me.txtArtText_3.MaxLength = 100
        Me.txtArtText_3.Name = "txtArtText_3"
        Me.txtArtText_3.Size = New System.Drawing.Size(262, 21)
        Me.txtArtText_3.TabIndex = 39
        '
        'txtRabatt_3
        '
        Me.txtRabatt_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRabatt_3.Location = New System.Drawing.Point(613, 124)
        Me.txtRabatt_3.MaxLength = 5
        Me.txtRabatt_3.Name = "txtRabatt_3"
        Me.txtRabatt_3.Size = New System.Drawing.Size(61, 21)
        Me.txtRabatt_3.TabIndex = 38
        Me.txtRabatt_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSteuer_3
        '
        Me.txtSteuer_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSteuer_3.Location = New System.Drawing.Point(563, 124)
        Me.txtSteuer_3.MaxLength = 5
        Me.txtSteuer_3.Name = "txtSteuer_3"
        Me.txtSteuer_3.Size = New System.Drawing.Size(44, 21)
        Me.txtSteuer_3.TabIndex = 37
        Me.txtSteuer_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPreis_3
        '
        Me.txtPreis_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPreis_3.Location = New System.Drawing.Point(397, 124)
        Me.txtPreis_3.MaxLength = 12
        Me.txtPreis_3.Name = "txtPreis_3"
        Me.txtPreis_3.Size = New System.Drawing.Size(77, 21)
        Me.txtPreis_3.TabIndex = 36
        Me.txtPreis_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtArtBez_3
        '
        Me.txtArtBez_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtBez_3.Location = New System.Drawing.Point(170, 124)
        Me.txtArtBez_3.MaxLength = 50
        Me.txtArtBez_3.Name = "txtArtBez_3"
        Me.txtArtBez_3.Size = New System.Drawing.Size(221, 21)
        Me.txtArtBez_3.TabIndex = 35
        '
        'txtArtNr_3
        '
        Me.txtArtNr_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtNr_3.Location = New System.Drawing.Point(80, 124)
        Me.txtArtNr_3.MaxLength = 15
        Me.txtArtNr_3.Name = "txtArtNr_3"
        Me.txtArtNr_3.Size = New System.Drawing.Size(84, 21)
        Me.txtArtNr_3.TabIndex = 34
        '
        'txtMenge_3
        '
        Me.txtMenge_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenge_3.Location = New System.Drawing.Point(6, 124)
        Me.txtMenge_3.MaxLength = 10
        Me.txtMenge_3.Name = "txtMenge_3"
        Me.txtMenge_3.Size = New System.Drawing.Size(68, 21)
        Me.txtMenge_3.TabIndex = 33
        Me.txtMenge_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmbEinheit_2
        '
        Me.cmbEinheit_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEinheit_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEinheit_2.FormattingEnabled = True
        Me.cmbEinheit_2.Location = New System.Drawing.Point(484, 97)
        Me.cmbEinheit_2.Name = "cmbEinheit_2"
        Me.cmbEinheit_2.Size = New System.Drawing.Size(73, 21)
        Me.cmbEinheit_2.TabIndex = 29
        '
        'txtArtText_2
        '
        Me.txtArtText_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtText_2.Location = New System.Drawing.Point(680, 97)
        Me.txtArtText_2.MaxLength = 100
        Me.txtArtText_2.Name = "txtArtText_2"
        Me.txtArtText_2.Size = New System.Drawing.Size(262, 21)
        Me.txtArtText_2.TabIndex = 31
        '
        'txtRabatt_2
        '
        Me.txtRabatt_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRabatt_2.Location = New System.Drawing.Point(613, 97)
        Me.txtRabatt_2.MaxLength = 5
        Me.txtRabatt_2.Name = "txtRabatt_2"
        Me.txtRabatt_2.Size = New System.Drawing.Size(61, 21)
        Me.txtRabatt_2.TabIndex = 30
        Me.txtRabatt_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSteuer_2
        '
        Me.txtSteuer_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSteuer_2.Location = New System.Drawing.Point(563, 97)
        Me.txtSteuer_2.MaxLength = 5
        Me.txtSteuer_2.Name = "txtSteuer_2"
        Me.txtSteuer_2.Size = New System.Drawing.Size(44, 21)
        Me.txtSteuer_2.TabIndex = 29
        Me.txtSteuer_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPreis_2
        '
        Me.txtPreis_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPreis_2.Location = New System.Drawing.Point(397, 97)
        Me.txtPreis_2.MaxLength = 12
        Me.txtPreis_2.Name = "txtPreis_2"
        Me.txtPreis_2.Size = New System.Drawing.Size(77, 21)
        Me.txtPreis_2.TabIndex = 28
        Me.txtPreis_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtArtBez_2
        '
        Me.txtArtBez_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtBez_2.Location = New System.Drawing.Point(170, 97)
        Me.txtArtBez_2.MaxLength = 50
        Me.txtArtBez_2.Name = "txtArtBez_2"
        Me.txtArtBez_2.Size = New System.Drawing.Size(221, 21)
        Me.txtArtBez_2.TabIndex = 27
        '
        'txtArtNr_2
        '
        Me.txtArtNr_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtNr_2.Location = New System.Drawing.Point(80, 97)
        Me.txtArtNr_2.MaxLength = 15
        Me.txtArtNr_2.Name = "txtArtNr_2"
        Me.txtArtNr_2.Size = New System.Drawing.Size(84, 21)
        Me.txtArtNr_2.TabIndex = 26
        '
        'txtMenge_2
        '
        Me.txtMenge_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenge_2.Location = New System.Drawing.Point(6, 97)
        Me.txtMenge_2.MaxLength = 10
        Me.txtMenge_2.Name = "txtMenge_2"
        Me.txtMenge_2.Size = New System.Drawing.Size(68, 21)
        Me.txtMenge_2.TabIndex = 25
        Me.txtMenge_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmbEinheit_1
        '
        Me.cmbEinheit_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEinheit_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEinheit_1.FormattingEnabled = True
        Me.cmbEinheit_1.Location = New System.Drawing.Point(484, 70)
        Me.cmbEinheit_1.Name = "cmbEinheit_1"
        Me.cmbEinheit_1.Size = New System.Drawing.Size(73, 21)
        Me.cmbEinheit_1.TabIndex = 21
        '
        'txtArtText_1
        '
        Me.txtArtText_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtText_1.Location = New System.Drawing.Point(680, 70)
        Me.txtArtText_1.MaxLength = 100
        Me.txtArtText_1.Name = "txtArtText_1"
        Me.txtArtText_1.Size = New System.Drawing.Size(262, 21)
        Me.txtArtText_1.TabIndex = 23
        '
        'txtRabatt_1
        '
        Me.txtRabatt_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRabatt_1.Location = New System.Drawing.Point(613, 70)
        Me.txtRabatt_1.MaxLength = 5
        Me.txtRabatt_1.Name = "txtRabatt_1"
        Me.txtRabatt_1.Size = New System.Drawing.Size(61, 21)
        Me.txtRabatt_1.TabIndex = 22
        Me.txtRabatt_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSteuer_1
        '
        Me.txtSteuer_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSteuer_1.Location = New System.Drawing.Point(563, 70)
        Me.txtSteuer_1.MaxLength = 5
        Me.txtSteuer_1.Name = "txtSteuer_1"
        Me.txtSteuer_1.Size = New System.Drawing.Size(44, 21)
        Me.txtSteuer_1.TabIndex = 21
        Me.txtSteuer_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPreis_1
        '
        Me.txtPreis_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPreis_1.Location = New System.Drawing.Point(397, 70)
        Me.txtPreis_1.MaxLength = 12
        Me.txtPreis_1.Name = "txtPreis_1"
        Me.txtPreis_1.Size = New System.Drawing.Size(77, 21)
        Me.txtPreis_1.TabIndex = 20
        Me.txtPreis_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtArtBez_1
        '
        Me.txtArtBez_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtBez_1.Location = New System.Drawing.Point(170, 70)
        Me.txtArtBez_1.MaxLength = 50
        Me.txtArtBez_1.Name = "txtArtBez_1"
        Me.txtArtBez_1.Size = New System.Drawing.Size(221, 21)
        Me.txtArtBez_1.TabIndex = 19
        '
        'txtArtNr_1
        '
        Me.txtArtNr_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtNr_1.Location = New System.Drawing.Point(80, 70)
        Me.txtArtNr_1.MaxLength = 15
        Me.txtArtNr_1.Name = "txtArtNr_1"
        Me.txtArtNr_1.Size = New System.Drawing.Size(84, 21)
        Me.txtArtNr_1.TabIndex = 18
        '
        'txtMenge_1
        '
        Me.txtMenge_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenge_1.Location = New System.Drawing.Point(6, 70)
        Me.txtMenge_1.MaxLength = 10
        Me.txtMenge_1.Name = "txtMenge_1"
        Me.txtMenge_1.Size = New System.Drawing.Size(68, 21)
        Me.txtMenge_1.TabIndex = 17
        Me.txtMenge_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmbEinheit_0
        '
        Me.cmbEinheit_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEinheit_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEinheit_0.FormattingEnabled = True
        Me.cmbEinheit_0.Location = New System.Drawing.Point(484, 43)
        Me.cmbEinheit_0.Name = "cmbEinheit_0"
        Me.cmbEinheit_0.Size = New System.Drawing.Size(73, 21)
        Me.cmbEinheit_0.TabIndex = 11
        '
        'txtArtText_0
        '
        Me.txtArtText_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtText_0.Location = New System.Drawing.Point(680, 43)
        Me.txtArtText_0.MaxLength = 100
        Me.txtArtText_0.Name = "txtArtText_0"
        Me.txtArtText_0.Size = New System.Drawing.Size(262, 21)
        Me.txtArtText_0.TabIndex = 15
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(681, 23)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(120, 13)
        Me.Label25.TabIndex = 14
        Me.Label25.Text = "Artikelbeschreibung"
        '
        'txtRabatt_0
        '
        Me.txtRabatt_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRabatt_0.Location = New System.Drawing.Point(613, 43)
        Me.txtRabatt_0.MaxLength = 5
        Me.txtRabatt_0.Name = "txtRabatt_0"
        Me.txtRabatt_0.Size = New System.Drawing.Size(61, 21)
        Me.txtRabatt_0.TabIndex = 13
        Me.txtRabatt_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(614, 23)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(60, 13)
        Me.Label23.TabIndex = 12
        Me.Label23.Text = "Rabatt %"
        '
        'txtSteuer_0
        '
        Me.txtSteuer_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSteuer_0.Location = New System.Drawing.Point(563, 43)
        Me.txtSteuer_0.MaxLength = 5
        Me.txtSteuer_0.Name = "txtSteuer_0"
        Me.txtSteuer_0.Size = New System.Drawing.Size(44, 21)
        Me.txtSteuer_0.TabIndex = 11
        Me.txtSteuer_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(564, 23)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(43, 13)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "USt %"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(481, 23)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(45, 13)
        Me.Label21.TabIndex = 8
        Me.Label21.Text = "Einheit"
        '
        'txtPreis_0
        '
        Me.txtPreis_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPreis_0.Location = New System.Drawing.Point(397, 43)
        Me.txtPreis_0.MaxLength = 12
        Me.txtPreis_0.Name = "txtPreis_0"
        Me.txtPreis_0.Size = New System.Drawing.Size(77, 21)
        Me.txtPreis_0.TabIndex = 7
        Me.txtPreis_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(398, 23)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(69, 13)
        Me.Label20.TabIndex = 6
        Me.Label20.Text = "Preis Netto"
        '
        'txtArtBez_0
        '
        Me.txtArtBez_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtBez_0.Location = New System.Drawing.Point(170, 43)
        Me.txtArtBez_0.MaxLength = 50
        Me.txtArtBez_0.Name = "txtArtBez_0"
        Me.txtArtBez_0.Size = New System.Drawing.Size(221, 21)
        Me.txtArtBez_0.TabIndex = 5
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(171, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(79, 13)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Bezeichnung"
        '
        'txtArtNr_0
        '
        Me.txtArtNr_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtNr_0.Location = New System.Drawing.Point(80, 43)
        Me.txtArtNr_0.MaxLength = 15
        Me.txtArtNr_0.Name = "txtArtNr_0"
        Me.txtArtNr_0.Size = New System.Drawing.Size(84, 21)
        Me.txtArtNr_0.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(81, 23)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(39, 13)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "ArtNr."
        '
        'txtMenge_0
        '
        Me.txtMenge_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenge_0.Location = New System.Drawing.Point(6, 43)
        Me.txtMenge_0.MaxLength = 10
        Me.txtMenge_0.Name = "txtMenge_0"
        Me.txtMenge_0.Size = New System.Drawing.Size(68, 21)
        Me.txtMenge_0.TabIndex = 1
        Me.txtMenge_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(7, 23)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(44, 13)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "Menge"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Check2_1)
        Me.GroupBox4.Controls.Add(Me.txtNachlassUSt_1)
        Me.GroupBox4.Controls.Add(Me.txtNachlassGrund_1)
        Me.GroupBox4.Controls.Add(Me.txtNachlassProz_1)
        Me.GroupBox4.Controls.Add(Me.Check2_0)
        Me.GroupBox4.Controls.Add(Me.txtNachlassUSt_0)
        Me.GroupBox4.Controls.Add(Me.Label33)
        Me.GroupBox4.Controls.Add(Me.Label35)
        Me.GroupBox4.Controls.Add(Me.txtNachlassGrund_0)
        Me.GroupBox4.Controls.Add(Me.Label37)
        Me.GroupBox4.Controls.Add(Me.txtNachlassProz_0)
        Me.GroupBox4.Controls.Add(Me.Label38)
        Me.GroupBox4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(12, 414)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(424, 100)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Nachlass / Aufschlag"
        '
        'Check2_1
        '
        Me.Check2_1.AutoSize = True
        Me.Check2_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Check2_1.Location = New System.Drawing.Point(365, 73)
        Me.Check2_1.Name = "Check2_1"
        Me.Check2_1.Size = New System.Drawing.Size(15, 14)
        Me.Check2_1.TabIndex = 53
        Me.Check2_1.TabStop = False
        Me.Check2_1.UseVisualStyleBackColor = True
        '
        'txtNachlassUSt_1
        '
        Me.txtNachlassUSt_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassUSt_1.Location = New System.Drawing.Point(283, 70)
        Me.txtNachlassUSt_1.MaxLength = 5
        Me.txtNachlassUSt_1.Name = "txtNachlassUSt_1"
        Me.txtNachlassUSt_1.Size = New System.Drawing.Size(44, 21)
        Me.txtNachlassUSt_1.TabIndex = 52
        Me.txtNachlassUSt_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtNachlassGrund_1
        '
        Me.txtNachlassGrund_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassGrund_1.Location = New System.Drawing.Point(65, 70)
        Me.txtNachlassGrund_1.MaxLength = 80
        Me.txtNachlassGrund_1.Name = "txtNachlassGrund_1"
        Me.txtNachlassGrund_1.Size = New System.Drawing.Size(212, 21)
        Me.txtNachlassGrund_1.TabIndex = 51
        '
        'txtNachlassProz_1
        '
        Me.txtNachlassProz_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassProz_1.Location = New System.Drawing.Point(6, 70)
        Me.txtNachlassProz_1.MaxLength = 5
        Me.txtNachlassProz_1.Name = "txtNachlassProz_1"
        Me.txtNachlassProz_1.Size = New System.Drawing.Size(53, 21)
        Me.txtNachlassProz_1.TabIndex = 50
        Me.txtNachlassProz_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Check2_0
        '
        Me.Check2_0.AutoSize = True
        Me.Check2_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Check2_0.Location = New System.Drawing.Point(365, 46)
        Me.Check2_0.Name = "Check2_0"
        Me.Check2_0.Size = New System.Drawing.Size(15, 14)
        Me.Check2_0.TabIndex = 49
        Me.Check2_0.TabStop = False
        Me.Check2_0.UseVisualStyleBackColor = True
        '
        'txtNachlassUSt_0
        '
        Me.txtNachlassUSt_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassUSt_0.Location = New System.Drawing.Point(283, 43)
        Me.txtNachlassUSt_0.MaxLength = 5
        Me.txtNachlassUSt_0.Name = "txtNachlassUSt_0"
        Me.txtNachlassUSt_0.Size = New System.Drawing.Size(44, 21)
        Me.txtNachlassUSt_0.TabIndex = 11
        Me.txtNachlassUSt_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(284, 23)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(43, 13)
        Me.Label33.TabIndex = 10
        Me.Label33.Text = "USt %"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(344, 23)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(62, 13)
        Me.Label35.TabIndex = 6
        Me.Label35.Text = "Aufschlag"
        '
        'txtNachlassGrund_0
        '
        Me.txtNachlassGrund_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassGrund_0.Location = New System.Drawing.Point(65, 43)
        Me.txtNachlassGrund_0.MaxLength = 80
        Me.txtNachlassGrund_0.Name = "txtNachlassGrund_0"
        Me.txtNachlassGrund_0.Size = New System.Drawing.Size(212, 21)
        Me.txtNachlassGrund_0.TabIndex = 3
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(66, 23)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(127, 13)
        Me.Label37.TabIndex = 2
        Me.Label37.Text = "Grund / Bezeichnung"
        '
        'txtNachlassProz_0
        '
        Me.txtNachlassProz_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNachlassProz_0.Location = New System.Drawing.Point(6, 43)
        Me.txtNachlassProz_0.MaxLength = 5
        Me.txtNachlassProz_0.Name = "txtNachlassProz_0"
        Me.txtNachlassProz_0.Size = New System.Drawing.Size(53, 21)
        Me.txtNachlassProz_0.TabIndex = 1
        Me.txtNachlassProz_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(7, 23)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(52, 13)
        Me.Label38.TabIndex = 0
        Me.Label38.Text = "Proz. %"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.cmdAttach_1)
        Me.GroupBox5.Controls.Add(Me.txtAnlageText_1)
        Me.GroupBox5.Controls.Add(Me.txtAnlage_1)
        Me.GroupBox5.Controls.Add(Me.cmdAttach_0)
        Me.GroupBox5.Controls.Add(Me.txtAnlageText_0)
        Me.GroupBox5.Controls.Add(Me.Label28)
        Me.GroupBox5.Controls.Add(Me.txtAnlage_0)
        Me.GroupBox5.Controls.Add(Me.Label29)
        Me.GroupBox5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(452, 414)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(512, 100)
        Me.GroupBox5.TabIndex = 4
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Anlagen"
        '
        'cmdAttach_1
        '
        Me.cmdAttach_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAttach_1.Location = New System.Drawing.Point(150, 67)
        Me.cmdAttach_1.Name = "cmdAttach_1"
        Me.cmdAttach_1.Size = New System.Drawing.Size(27, 25)
        Me.cmdAttach_1.TabIndex = 55
        Me.cmdAttach_1.TabStop = False
        Me.cmdAttach_1.Text = "..."
        Me.cmdAttach_1.UseVisualStyleBackColor = True
        '
        'txtAnlageText_1
        '
        Me.txtAnlageText_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnlageText_1.Location = New System.Drawing.Point(187, 69)
        Me.txtAnlageText_1.MaxLength = 100
        Me.txtAnlageText_1.Name = "txtAnlageText_1"
        Me.txtAnlageText_1.Size = New System.Drawing.Size(315, 21)
        Me.txtAnlageText_1.TabIndex = 54
        '
        'txtAnlage_1
        '
        Me.txtAnlage_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnlage_1.Location = New System.Drawing.Point(6, 69)
        Me.txtAnlage_1.MaxLength = 255
        Me.txtAnlage_1.Name = "txtAnlage_1"
        Me.txtAnlage_1.Size = New System.Drawing.Size(141, 21)
        Me.txtAnlage_1.TabIndex = 53
        '
        'cmdAttach_0
        '
        Me.cmdAttach_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAttach_0.Location = New System.Drawing.Point(150, 41)
        Me.cmdAttach_0.Name = "cmdAttach_0"
        Me.cmdAttach_0.Size = New System.Drawing.Size(27, 25)
        Me.cmdAttach_0.TabIndex = 52
        Me.cmdAttach_0.TabStop = False
        Me.cmdAttach_0.Text = "..."
        Me.cmdAttach_0.UseVisualStyleBackColor = True
        '
        'txtAnlageText_0
        '
        Me.txtAnlageText_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnlageText_0.Location = New System.Drawing.Point(187, 43)
        Me.txtAnlageText_0.MaxLength = 100
        Me.txtAnlageText_0.Name = "txtAnlageText_0"
        Me.txtAnlageText_0.Size = New System.Drawing.Size(315, 21)
        Me.txtAnlageText_0.TabIndex = 3
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(184, 23)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(84, 13)
        Me.Label28.TabIndex = 2
        Me.Label28.Text = "Beschreibung"
        '
        'txtAnlage_0
        '
        Me.txtAnlage_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnlage_0.Location = New System.Drawing.Point(6, 43)
        Me.txtAnlage_0.MaxLength = 255
        Me.txtAnlage_0.Name = "txtAnlage_0"
        Me.txtAnlage_0.Size = New System.Drawing.Size(141, 21)
        Me.txtAnlage_0.TabIndex = 1
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(7, 23)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(79, 13)
        Me.Label29.TabIndex = 0
        Me.Label29.Text = "Bezeichnung"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Panel2)
        Me.GroupBox6.Controls.Add(Me.txtZahlung_4)
        Me.GroupBox6.Controls.Add(Me.Label32)
        Me.GroupBox6.Controls.Add(Me.Panel1)
        Me.GroupBox6.Controls.Add(Me.chkZW_1)
        Me.GroupBox6.Controls.Add(Me.chkZW_0)
        Me.GroupBox6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(12, 522)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(708, 160)
        Me.GroupBox6.TabIndex = 5
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Zahlungsdetails"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtZahlung_5)
        Me.Panel2.Controls.Add(Me.Label34)
        Me.Panel2.Controls.Add(Me.txtZahlung_6)
        Me.Panel2.Controls.Add(Me.Label36)
        Me.Panel2.Controls.Add(Me.txtZahlung_7)
        Me.Panel2.Controls.Add(Me.Label39)
        Me.Panel2.Controls.Add(Me.txtZahlung_8)
        Me.Panel2.Controls.Add(Me.Label40)
        Me.Panel2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(152, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(696, 54)
        Me.Panel2.TabIndex = 57
        Me.Panel2.Visible = False
        '
        'txtZahlung_5
        '
        Me.txtZahlung_5.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtZahlung_5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_5.Location = New System.Drawing.Point(456, 30)
        Me.txtZahlung_5.MaxLength = 30
        Me.txtZahlung_5.Name = "txtZahlung_5"
        Me.txtZahlung_5.Size = New System.Drawing.Size(230, 21)
        Me.txtZahlung_5.TabIndex = 11
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(345, 33)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(86, 13)
        Me.Label34.TabIndex = 10
        Me.Label34.Text = "Gläubiger-ID:"
        '
        'txtZahlung_6
        '
        Me.txtZahlung_6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_6.Location = New System.Drawing.Point(456, 3)
        Me.txtZahlung_6.MaxLength = 50
        Me.txtZahlung_6.Name = "txtZahlung_6"
        Me.txtZahlung_6.Size = New System.Drawing.Size(230, 21)
        Me.txtZahlung_6.TabIndex = 9
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(345, 6)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(78, 13)
        Me.Label36.TabIndex = 8
        Me.Label36.Text = "Mandatsref.:"
        '
        'txtZahlung_7
        '
        Me.txtZahlung_7.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtZahlung_7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_7.Location = New System.Drawing.Point(146, 30)
        Me.txtZahlung_7.MaxLength = 11
        Me.txtZahlung_7.Name = "txtZahlung_7"
        Me.txtZahlung_7.Size = New System.Drawing.Size(93, 21)
        Me.txtZahlung_7.TabIndex = 7
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(3, 33)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(34, 13)
        Me.Label39.TabIndex = 6
        Me.Label39.Text = "BIC:"
        '
        'txtZahlung_8
        '
        Me.txtZahlung_8.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtZahlung_8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_8.Location = New System.Drawing.Point(146, 3)
        Me.txtZahlung_8.MaxLength = 30
        Me.txtZahlung_8.Name = "txtZahlung_8"
        Me.txtZahlung_8.Size = New System.Drawing.Size(187, 21)
        Me.txtZahlung_8.TabIndex = 5
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(3, 6)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(98, 13)
        Me.Label40.TabIndex = 4
        Me.Label40.Text = "IBAN Konto-Nr.:"
        '
        'txtZahlung_4
        '
        Me.txtZahlung_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_4.Location = New System.Drawing.Point(152, 125)
        Me.txtZahlung_4.MaxLength = 30
        Me.txtZahlung_4.Name = "txtZahlung_4"
        Me.txtZahlung_4.Size = New System.Drawing.Size(540, 21)
        Me.txtZahlung_4.TabIndex = 56
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(9, 128)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(137, 13)
        Me.Label32.TabIndex = 55
        Me.Label32.Text = "Zahlungsbedingungen:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtZahlung_3)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txtZahlung_2)
        Me.Panel1.Controls.Add(Me.Label31)
        Me.Panel1.Controls.Add(Me.txtZahlung_1)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Controls.Add(Me.txtZahlung_0)
        Me.Panel1.Controls.Add(Me.Label27)
        Me.Panel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(6, 63)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(696, 54)
        Me.Panel1.TabIndex = 54
        '
        'txtZahlung_3
        '
        Me.txtZahlung_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_3.Location = New System.Drawing.Point(456, 30)
        Me.txtZahlung_3.MaxLength = 100
        Me.txtZahlung_3.Name = "txtZahlung_3"
        Me.txtZahlung_3.Size = New System.Drawing.Size(230, 21)
        Me.txtZahlung_3.TabIndex = 11
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(345, 33)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(82, 13)
        Me.Label30.TabIndex = 10
        Me.Label30.Text = "Verwendung:"
        '
        'txtZahlung_2
        '
        Me.txtZahlung_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_2.Location = New System.Drawing.Point(456, 3)
        Me.txtZahlung_2.MaxLength = 100
        Me.txtZahlung_2.Name = "txtZahlung_2"
        Me.txtZahlung_2.Size = New System.Drawing.Size(230, 21)
        Me.txtZahlung_2.TabIndex = 9
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(345, 6)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(95, 13)
        Me.Label31.TabIndex = 8
        Me.Label31.Text = "Konto-Inhaber:"
        '
        'txtZahlung_1
        '
        Me.txtZahlung_1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtZahlung_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_1.Location = New System.Drawing.Point(146, 30)
        Me.txtZahlung_1.MaxLength = 11
        Me.txtZahlung_1.Name = "txtZahlung_1"
        Me.txtZahlung_1.Size = New System.Drawing.Size(93, 21)
        Me.txtZahlung_1.TabIndex = 7
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(3, 33)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(34, 13)
        Me.Label26.TabIndex = 6
        Me.Label26.Text = "BIC:"
        '
        'txtZahlung_0
        '
        Me.txtZahlung_0.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtZahlung_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZahlung_0.Location = New System.Drawing.Point(146, 3)
        Me.txtZahlung_0.MaxLength = 30
        Me.txtZahlung_0.Name = "txtZahlung_0"
        Me.txtZahlung_0.Size = New System.Drawing.Size(187, 21)
        Me.txtZahlung_0.TabIndex = 5
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(3, 6)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(98, 13)
        Me.Label27.TabIndex = 4
        Me.Label27.Text = "IBAN Konto-Nr.:"
        '
        'chkZW_1
        '
        Me.chkZW_1.AutoSize = True
        Me.chkZW_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZW_1.Location = New System.Drawing.Point(10, 40)
        Me.chkZW_1.Name = "chkZW_1"
        Me.chkZW_1.Size = New System.Drawing.Size(118, 17)
        Me.chkZW_1.TabIndex = 53
        Me.chkZW_1.Text = "SEPA Lastschrift"
        Me.chkZW_1.UseVisualStyleBackColor = True
        '
        'chkZW_0
        '
        Me.chkZW_0.AutoSize = True
        Me.chkZW_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZW_0.Location = New System.Drawing.Point(10, 20)
        Me.chkZW_0.Name = "chkZW_0"
        Me.chkZW_0.Size = New System.Drawing.Size(133, 17)
        Me.chkZW_0.TabIndex = 49
        Me.chkZW_0.Text = "SEPA Überweisung"
        Me.chkZW_0.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.txtSumme_3)
        Me.GroupBox7.Controls.Add(Me.Label44)
        Me.GroupBox7.Controls.Add(Me.Button5)
        Me.GroupBox7.Controls.Add(Me.txtSumme_2)
        Me.GroupBox7.Controls.Add(Me.Label43)
        Me.GroupBox7.Controls.Add(Me.txtSumme_1)
        Me.GroupBox7.Controls.Add(Me.Label41)
        Me.GroupBox7.Controls.Add(Me.txtSumme_0)
        Me.GroupBox7.Controls.Add(Me.Label42)
        Me.GroupBox7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.Location = New System.Drawing.Point(738, 522)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(226, 160)
        Me.GroupBox7.TabIndex = 6
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Kontrolle / Rundungsbetrag"
        '
        'txtSumme_3
        '
        Me.txtSumme_3.BackColor = System.Drawing.SystemColors.Window
        Me.txtSumme_3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSumme_3.Location = New System.Drawing.Point(117, 125)
        Me.txtSumme_3.MaxLength = 255
        Me.txtSumme_3.Name = "txtSumme_3"
        Me.txtSumme_3.Size = New System.Drawing.Size(96, 21)
        Me.txtSumme_3.TabIndex = 8
        Me.txtSumme_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(7, 123)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(87, 32)
        Me.Label44.TabIndex = 7
        Me.Label44.Text = "Tatsächlicher Betrag:"
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(6, 93)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(210, 24)
        Me.Button5.TabIndex = 6
        Me.Button5.Text = "Aktualisieren"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'txtSumme_2
        '
        Me.txtSumme_2.BackColor = System.Drawing.SystemColors.Window
        Me.txtSumme_2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSumme_2.Location = New System.Drawing.Point(117, 69)
        Me.txtSumme_2.MaxLength = 255
        Me.txtSumme_2.Name = "txtSumme_2"
        Me.txtSumme_2.ReadOnly = True
        Me.txtSumme_2.Size = New System.Drawing.Size(96, 21)
        Me.txtSumme_2.TabIndex = 5
        Me.txtSumme_2.TabStop = False
        Me.txtSumme_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(7, 72)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(104, 13)
        Me.Label43.TabIndex = 4
        Me.Label43.Text = "Gesamt Brutto:"
        '
        'txtSumme_1
        '
        Me.txtSumme_1.BackColor = System.Drawing.SystemColors.Window
        Me.txtSumme_1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSumme_1.Location = New System.Drawing.Point(117, 44)
        Me.txtSumme_1.MaxLength = 255
        Me.txtSumme_1.Name = "txtSumme_1"
        Me.txtSumme_1.ReadOnly = True
        Me.txtSumme_1.Size = New System.Drawing.Size(96, 21)
        Me.txtSumme_1.TabIndex = 3
        Me.txtSumme_1.TabStop = False
        Me.txtSumme_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(7, 47)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(87, 13)
        Me.Label41.TabIndex = 2
        Me.Label41.Text = "Steuerbetrag:"
        '
        'txtSumme_0
        '
        Me.txtSumme_0.BackColor = System.Drawing.SystemColors.Window
        Me.txtSumme_0.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSumme_0.Location = New System.Drawing.Point(117, 20)
        Me.txtSumme_0.MaxLength = 255
        Me.txtSumme_0.Name = "txtSumme_0"
        Me.txtSumme_0.ReadOnly = True
        Me.txtSumme_0.Size = New System.Drawing.Size(96, 21)
        Me.txtSumme_0.TabIndex = 1
        Me.txtSumme_0.TabStop = False
        Me.txtSumme_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(7, 23)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(90, 13)
        Me.Label42.TabIndex = 0
        Me.Label42.Text = "Gesamt Netto:"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(12, 688)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(155, 24)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Stammdaten"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(170, 688)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(155, 24)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Daten speichern"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(331, 688)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(155, 24)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Daten laden"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(744, 688)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(210, 24)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "XRechnung erstellen"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'CmbFormat
        '
        Me.CmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbFormat.FormattingEnabled = True
        Me.CmbFormat.Location = New System.Drawing.Point(629, 691)
        Me.CmbFormat.Name = "CmbFormat"
        Me.CmbFormat.Size = New System.Drawing.Size(91, 21)
        Me.CmbFormat.TabIndex = 11
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(503, 694)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(120, 13)
        Me.Label45.TabIndex = 10
        Me.Label45.Text = "Format XRechnung:"
        '
        'frmXRCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(976, 718)
        Me.Controls.Add(Me.CmbFormat)
        Me.Controls.Add(Me.Label45)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmXRCreate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "sevXRechnung 3.0 - Elektronische Rechnung im XML-Format"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
