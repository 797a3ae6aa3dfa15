<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Vivaxer
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Vivaxer))
        CB_COM = New ComboBox()
        BT_Connect = New Button()
        LB_Connect = New Label()
        TB_Log = New TextBox()
        TB_IP = New TextBox()
        TB_Port = New TextBox()
        BT_Listen = New Button()
        TB_LOG_GPS = New TextBox()
        LB_GPS = New Label()
        TB_Detec = New TextBox()
        CB_Canne = New ComboBox()
        TB_Trame = New TextBox()
        LB_BDD = New Label()
        BT_new = New Button()
        BT_open = New Button()
        SuspendLayout()
        ' 
        ' CB_COM
        ' 
        CB_COM.Anchor = AnchorStyles.Left
        CB_COM.BackColor = Color.White
        CB_COM.Font = New Font("ITC Avant Garde Std Bk", 10.2F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        CB_COM.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        CB_COM.FormattingEnabled = True
        CB_COM.Location = New Point(10, 7)
        CB_COM.Margin = New Padding(2, 3, 2, 3)
        CB_COM.Name = "CB_COM"
        CB_COM.Size = New Size(105, 28)
        CB_COM.TabIndex = 0
        ' 
        ' BT_Connect
        ' 
        BT_Connect.Font = New Font("ITC Avant Garde Std Bk", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        BT_Connect.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        BT_Connect.Location = New Point(124, 9)
        BT_Connect.Margin = New Padding(2, 3, 2, 3)
        BT_Connect.Name = "BT_Connect"
        BT_Connect.Size = New Size(100, 26)
        BT_Connect.TabIndex = 1
        BT_Connect.Text = "Callato"
        BT_Connect.UseVisualStyleBackColor = True
        ' 
        ' LB_Connect
        ' 
        LB_Connect.AutoSize = True
        LB_Connect.Font = New Font("ITC Avant Garde Std Bk", 10.2F)
        LB_Connect.ForeColor = Color.White
        LB_Connect.Location = New Point(236, 12)
        LB_Connect.Margin = New Padding(2, 0, 2, 0)
        LB_Connect.Name = "LB_Connect"
        LB_Connect.Size = New Size(64, 20)
        LB_Connect.TabIndex = 2
        LB_Connect.Text = "Label1"
        ' 
        ' TB_Log
        ' 
        TB_Log.BackColor = Color.White
        TB_Log.BorderStyle = BorderStyle.None
        TB_Log.Font = New Font("ITC Avant Garde Std Bk", 9F)
        TB_Log.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_Log.Location = New Point(10, 41)
        TB_Log.Margin = New Padding(2, 3, 2, 3)
        TB_Log.Multiline = True
        TB_Log.Name = "TB_Log"
        TB_Log.Size = New Size(565, 45)
        TB_Log.TabIndex = 3
        ' 
        ' TB_IP
        ' 
        TB_IP.BackColor = Color.White
        TB_IP.BorderStyle = BorderStyle.None
        TB_IP.Font = New Font("ITC Avant Garde Std Bk", 10.2F)
        TB_IP.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_IP.Location = New Point(10, 102)
        TB_IP.Margin = New Padding(2, 3, 2, 3)
        TB_IP.Name = "TB_IP"
        TB_IP.Size = New Size(212, 21)
        TB_IP.TabIndex = 4
        TB_IP.TextAlign = HorizontalAlignment.Center
        ' 
        ' TB_Port
        ' 
        TB_Port.Anchor = AnchorStyles.Left
        TB_Port.BackColor = Color.White
        TB_Port.BorderStyle = BorderStyle.None
        TB_Port.Font = New Font("ITC Avant Garde Std Bk", 10.2F)
        TB_Port.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_Port.Location = New Point(226, 102)
        TB_Port.Margin = New Padding(2, 3, 2, 3)
        TB_Port.Name = "TB_Port"
        TB_Port.Size = New Size(104, 21)
        TB_Port.TabIndex = 5
        TB_Port.TextAlign = HorizontalAlignment.Center
        ' 
        ' BT_Listen
        ' 
        BT_Listen.Font = New Font("ITC Avant Garde Std Bk", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        BT_Listen.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        BT_Listen.Location = New Point(334, 100)
        BT_Listen.Margin = New Padding(2, 3, 2, 3)
        BT_Listen.Name = "BT_Listen"
        BT_Listen.Size = New Size(100, 26)
        BT_Listen.TabIndex = 6
        BT_Listen.Text = "GPS"
        BT_Listen.UseVisualStyleBackColor = True
        ' 
        ' TB_LOG_GPS
        ' 
        TB_LOG_GPS.BackColor = Color.White
        TB_LOG_GPS.BorderStyle = BorderStyle.None
        TB_LOG_GPS.Font = New Font("ITC Avant Garde Std Bk", 9F)
        TB_LOG_GPS.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_LOG_GPS.Location = New Point(10, 135)
        TB_LOG_GPS.Margin = New Padding(2, 3, 2, 3)
        TB_LOG_GPS.Multiline = True
        TB_LOG_GPS.Name = "TB_LOG_GPS"
        TB_LOG_GPS.Size = New Size(565, 45)
        TB_LOG_GPS.TabIndex = 7
        ' 
        ' LB_GPS
        ' 
        LB_GPS.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        LB_GPS.AutoSize = True
        LB_GPS.Font = New Font("ITC Avant Garde Std Bk", 7.8F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        LB_GPS.ForeColor = Color.White
        LB_GPS.Location = New Point(434, 106)
        LB_GPS.Margin = New Padding(2, 0, 2, 0)
        LB_GPS.Name = "LB_GPS"
        LB_GPS.Size = New Size(71, 15)
        LB_GPS.TabIndex = 8
        LB_GPS.Text = "Statut Gps"
        LB_GPS.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' TB_Detec
        ' 
        TB_Detec.BackColor = Color.White
        TB_Detec.BorderStyle = BorderStyle.None
        TB_Detec.Font = New Font("ITC Avant Garde Std Bk", 9F)
        TB_Detec.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_Detec.Location = New Point(10, 193)
        TB_Detec.Margin = New Padding(2, 3, 2, 3)
        TB_Detec.Multiline = True
        TB_Detec.Name = "TB_Detec"
        TB_Detec.Size = New Size(565, 45)
        TB_Detec.TabIndex = 7
        ' 
        ' CB_Canne
        ' 
        CB_Canne.Anchor = AnchorStyles.Left
        CB_Canne.Font = New Font("ITC Avant Garde Std Bk", 10.2F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        CB_Canne.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        CB_Canne.FormattingEnabled = True
        CB_Canne.Location = New Point(10, 249)
        CB_Canne.Name = "CB_Canne"
        CB_Canne.Size = New Size(105, 28)
        CB_Canne.TabIndex = 9
        ' 
        ' TB_Trame
        ' 
        TB_Trame.Anchor = AnchorStyles.Left
        TB_Trame.BackColor = Color.White
        TB_Trame.BorderStyle = BorderStyle.None
        TB_Trame.Font = New Font("ITC Avant Garde Std Bk", 10.2F)
        TB_Trame.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        TB_Trame.Location = New Point(124, 252)
        TB_Trame.Margin = New Padding(2, 3, 2, 3)
        TB_Trame.Name = "TB_Trame"
        TB_Trame.Size = New Size(104, 21)
        TB_Trame.TabIndex = 5
        TB_Trame.TextAlign = HorizontalAlignment.Center
        ' 
        ' LB_BDD
        ' 
        LB_BDD.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        LB_BDD.AutoSize = True
        LB_BDD.Font = New Font("ITC Avant Garde Std Bk", 10.2F)
        LB_BDD.ForeColor = Color.White
        LB_BDD.Location = New Point(236, 253)
        LB_BDD.Margin = New Padding(2, 0, 2, 0)
        LB_BDD.Name = "LB_BDD"
        LB_BDD.Size = New Size(52, 20)
        LB_BDD.TabIndex = 8
        LB_BDD.Text = "gpkg"
        ' 
        ' BT_new
        ' 
        BT_new.Font = New Font("ITC Avant Garde Std Bk", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        BT_new.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        BT_new.Image = CType(resources.GetObject("BT_new.Image"), Image)
        BT_new.Location = New Point(550, 9)
        BT_new.Margin = New Padding(2, 3, 2, 3)
        BT_new.Name = "BT_new"
        BT_new.Size = New Size(26, 26)
        BT_new.TabIndex = 1
        BT_new.UseVisualStyleBackColor = True
        ' 
        ' BT_open
        ' 
        BT_open.Font = New Font("ITC Avant Garde Std Bk", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        BT_open.ForeColor = Color.FromArgb(CByte(68), CByte(172), CByte(200))
        BT_open.Image = CType(resources.GetObject("BT_open.Image"), Image)
        BT_open.Location = New Point(522, 9)
        BT_open.Margin = New Padding(2, 3, 2, 3)
        BT_open.Name = "BT_open"
        BT_open.Size = New Size(26, 26)
        BT_open.TabIndex = 10
        BT_open.UseVisualStyleBackColor = True
        ' 
        ' Vivaxer
        ' 
        AutoScaleDimensions = New SizeF(9F, 17F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(160), CByte(212), CByte(227))
        BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), Image)
        BackgroundImageLayout = ImageLayout.Stretch
        ClientSize = New Size(587, 283)
        Controls.Add(BT_open)
        Controls.Add(CB_Canne)
        Controls.Add(LB_BDD)
        Controls.Add(LB_GPS)
        Controls.Add(TB_Detec)
        Controls.Add(TB_LOG_GPS)
        Controls.Add(BT_Listen)
        Controls.Add(TB_Trame)
        Controls.Add(TB_Port)
        Controls.Add(TB_IP)
        Controls.Add(TB_Log)
        Controls.Add(LB_Connect)
        Controls.Add(BT_new)
        Controls.Add(BT_Connect)
        Controls.Add(CB_COM)
        Font = New Font("ITC Avant Garde Std Bk", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Margin = New Padding(2, 3, 2, 3)
        MaximumSize = New Size(898, 330)
        Name = "Vivaxer"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Callato Listener"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents CB_COM As ComboBox
    Friend WithEvents BT_Connect As Button
    Friend WithEvents LB_Connect As Label
    Friend WithEvents TB_Log As TextBox
    Friend WithEvents TB_IP As TextBox
    Friend WithEvents TB_Port As TextBox
    Friend WithEvents BT_Listen As Button
    Friend WithEvents TB_LOG_GPS As TextBox
    Friend WithEvents LB_GPS As Label
    Friend WithEvents TB_Detec As TextBox
    Friend WithEvents CB_Canne As ComboBox
    Friend WithEvents TB_Trame As TextBox
    Friend WithEvents LB_BDD As Label
    Friend WithEvents BT_new As Button
    Friend WithEvents BT_open As Button
End Class
