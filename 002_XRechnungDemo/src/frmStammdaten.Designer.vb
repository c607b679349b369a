<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStammdaten
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtData_2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtData_1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtData_0 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtData_3 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtData_6 = New System.Windows.Forms.TextBox()
        Me.txtData_5 = New System.Windows.Forms.TextBox()
        Me.txtData_4 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtData_7 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtData_10 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtData_9 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtData_8 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtData_11 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtData_12 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtData_13 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtData_14 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtData_15 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtData_17 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtData_16 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtData_2
        '
        Me.txtData_2.BackColor = System.Drawing.SystemColors.Window
        Me.txtData_2.Location = New System.Drawing.Point(175, 101)
        Me.txtData_2.MaxLength = 100
        Me.txtData_2.Name = "txtData_2"
        Me.txtData_2.Size = New System.Drawing.Size(396, 21)
        Me.txtData_2.TabIndex = 15
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Straße:"
        '
        'txtData_1
        '
        Me.txtData_1.BackColor = System.Drawing.SystemColors.Window
        Me.txtData_1.Location = New System.Drawing.Point(175, 74)
        Me.txtData_1.MaxLength = 100
        Me.txtData_1.Name = "txtData_1"
        Me.txtData_1.Size = New System.Drawing.Size(396, 21)
        Me.txtData_1.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Handelsname:"
        '
        'txtData_0
        '
        Me.txtData_0.BackColor = System.Drawing.SystemColors.Window
        Me.txtData_0.Location = New System.Drawing.Point(175, 47)
        Me.txtData_0.MaxLength = 100
        Me.txtData_0.Name = "txtData_0"
        Me.txtData_0.Size = New System.Drawing.Size(396, 21)
        Me.txtData_0.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Name/Firma:"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.DodgerBlue
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(559, 21)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = " FIRMEN STAMMDATEN"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtData_3
        '
        Me.txtData_3.BackColor = System.Drawing.SystemColors.Window
        Me.txtData_3.Location = New System.Drawing.Point(175, 128)
        Me.txtData_3.MaxLength = 100
        Me.txtData_3.Name = "txtData_3"
        Me.txtData_3.Size = New System.Drawing.Size(396, 21)
        Me.txtData_3.TabIndex = 17
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 131)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Adresszusatz:"
        '
        'txtData_6
        '
        Me.txtData_6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_6.Location = New System.Drawing.Point(274, 155)
        Me.txtData_6.MaxLength = 100
        Me.txtData_6.Name = "txtData_6"
        Me.txtData_6.Size = New System.Drawing.Size(297, 21)
        Me.txtData_6.TabIndex = 21
        '
        'txtData_5
        '
        Me.txtData_5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_5.Location = New System.Drawing.Point(212, 155)
        Me.txtData_5.MaxLength = 8
        Me.txtData_5.Name = "txtData_5"
        Me.txtData_5.Size = New System.Drawing.Size(56, 21)
        Me.txtData_5.TabIndex = 20
        '
        'txtData_4
        '
        Me.txtData_4.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtData_4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_4.Location = New System.Drawing.Point(175, 155)
        Me.txtData_4.MaxLength = 2
        Me.txtData_4.Name = "txtData_4"
        Me.txtData_4.Size = New System.Drawing.Size(31, 21)
        Me.txtData_4.TabIndex = 19
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 158)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Land, Plz Ort:"
        '
        'txtData_7
        '
        Me.txtData_7.BackColor = System.Drawing.SystemColors.Window
        Me.txtData_7.Location = New System.Drawing.Point(175, 182)
        Me.txtData_7.MaxLength = 100
        Me.txtData_7.Name = "txtData_7"
        Me.txtData_7.Size = New System.Drawing.Size(396, 21)
        Me.txtData_7.TabIndex = 23
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 185)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(107, 13)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "Registernummer:"
        '
        'txtData_10
        '
        Me.txtData_10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_10.Location = New System.Drawing.Point(175, 236)
        Me.txtData_10.MaxLength = 100
        Me.txtData_10.Name = "txtData_10"
        Me.txtData_10.Size = New System.Drawing.Size(396, 21)
        Me.txtData_10.TabIndex = 29
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(12, 239)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "E-Mail:"
        '
        'txtData_9
        '
        Me.txtData_9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_9.Location = New System.Drawing.Point(451, 209)
        Me.txtData_9.MaxLength = 20
        Me.txtData_9.Name = "txtData_9"
        Me.txtData_9.Size = New System.Drawing.Size(120, 21)
        Me.txtData_9.TabIndex = 27
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(376, 212)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 13)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Steuer-Nr.:"
        '
        'txtData_8
        '
        Me.txtData_8.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtData_8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_8.Location = New System.Drawing.Point(175, 209)
        Me.txtData_8.MaxLength = 20
        Me.txtData_8.Name = "txtData_8"
        Me.txtData_8.Size = New System.Drawing.Size(141, 21)
        Me.txtData_8.TabIndex = 25
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(12, 212)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 13)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "USt.-Id.Nr.:"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(175, 271)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(324, 17)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "Deutsche Kleinunternehmerregelung nach §19 UStG"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 272)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(155, 13)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Anzuwendende Regelung:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(13, 298)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(57, 13)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "Kontakt"
        '
        'txtData_11
        '
        Me.txtData_11.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_11.Location = New System.Drawing.Point(176, 317)
        Me.txtData_11.MaxLength = 100
        Me.txtData_11.Name = "txtData_11"
        Me.txtData_11.Size = New System.Drawing.Size(396, 21)
        Me.txtData_11.TabIndex = 34
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(13, 320)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(45, 13)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Name:"
        '
        'txtData_12
        '
        Me.txtData_12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_12.Location = New System.Drawing.Point(175, 344)
        Me.txtData_12.MaxLength = 100
        Me.txtData_12.Name = "txtData_12"
        Me.txtData_12.Size = New System.Drawing.Size(396, 21)
        Me.txtData_12.TabIndex = 36
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(13, 347)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(46, 13)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "E-Mail:"
        '
        'txtData_13
        '
        Me.txtData_13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_13.Location = New System.Drawing.Point(175, 371)
        Me.txtData_13.MaxLength = 100
        Me.txtData_13.Name = "txtData_13"
        Me.txtData_13.Size = New System.Drawing.Size(396, 21)
        Me.txtData_13.TabIndex = 38
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(12, 374)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(53, 13)
        Me.Label15.TabIndex = 37
        Me.Label15.Text = "Telefon:"
        '
        'txtData_14
        '
        Me.txtData_14.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtData_14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_14.Location = New System.Drawing.Point(175, 418)
        Me.txtData_14.MaxLength = 30
        Me.txtData_14.Name = "txtData_14"
        Me.txtData_14.Size = New System.Drawing.Size(249, 21)
        Me.txtData_14.TabIndex = 41
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(12, 421)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(126, 13)
        Me.Label16.TabIndex = 40
        Me.Label16.Text = "IBAN Kontonummer:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(12, 399)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(113, 13)
        Me.Label17.TabIndex = 39
        Me.Label17.Text = "Bankverbindung"
        '
        'txtData_15
        '
        Me.txtData_15.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtData_15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_15.Location = New System.Drawing.Point(473, 418)
        Me.txtData_15.MaxLength = 11
        Me.txtData_15.Name = "txtData_15"
        Me.txtData_15.Size = New System.Drawing.Size(98, 21)
        Me.txtData_15.TabIndex = 43
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(430, 421)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(34, 13)
        Me.Label18.TabIndex = 42
        Me.Label18.Text = "BIC:"
        '
        'txtData_17
        '
        Me.txtData_17.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtData_17.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_17.Location = New System.Drawing.Point(176, 472)
        Me.txtData_17.MaxLength = 100
        Me.txtData_17.Name = "txtData_17"
        Me.txtData_17.Size = New System.Drawing.Size(396, 21)
        Me.txtData_17.TabIndex = 47
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(13, 475)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(86, 13)
        Me.Label19.TabIndex = 46
        Me.Label19.Text = "Gläubiger-ID:"
        '
        'txtData_16
        '
        Me.txtData_16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtData_16.Location = New System.Drawing.Point(176, 445)
        Me.txtData_16.MaxLength = 100
        Me.txtData_16.Name = "txtData_16"
        Me.txtData_16.Size = New System.Drawing.Size(396, 21)
        Me.txtData_16.TabIndex = 45
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(14, 448)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(95, 13)
        Me.Label20.TabIndex = 44
        Me.Label20.Text = "Konto-Inhaber:"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(451, 512)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 26)
        Me.Button2.TabIndex = 49
        Me.Button2.Text = "Abbrechen"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(325, 512)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(120, 26)
        Me.Button1.TabIndex = 48
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmStammdaten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(586, 545)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtData_17)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.txtData_16)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.txtData_15)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.txtData_14)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.txtData_13)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtData_12)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.txtData_11)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.txtData_10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtData_9)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtData_8)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtData_7)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtData_6)
        Me.Controls.Add(Me.txtData_5)
        Me.Controls.Add(Me.txtData_4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtData_3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtData_2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtData_1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtData_0)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmStammdaten"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Firmen-Stammdaten"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtData_2 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtData_1 As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtData_0 As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents txtData_3 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtData_6 As TextBox
    Friend WithEvents txtData_5 As TextBox
    Friend WithEvents txtData_4 As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtData_7 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtData_10 As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtData_9 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtData_8 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtData_11 As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents txtData_12 As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents txtData_13 As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents txtData_14 As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents txtData_15 As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents txtData_17 As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents txtData_16 As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
End Class
