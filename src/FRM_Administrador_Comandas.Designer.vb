<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Adm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FRM_Adm))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PowerButton50 = New Arcadia.PowerTouch.PowerButton
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.BotaoFechar = New Stimulsoft.Controls.StiButton
        Me.BotaoMinizar = New Stimulsoft.Controls.StiButton
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'PowerButton50
        '
        Me.PowerButton50.Active = False
        Me.PowerButton50.AppearanceStyle = Arcadia.PowerTouch.PowerButtonEnum.asdAppearanceStyle.asdDefaultAppearance
        Me.PowerButton50.BackColor = System.Drawing.SystemColors.Control
        Me.PowerButton50.Bevel = 0
        Me.PowerButton50.BorderColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.PowerButton50.BorderStyle = Arcadia.PowerTouch.PowerButtonEnum.asdBorderStyle.asdBSDefault
        Me.PowerButton50.ClickSound = Arcadia.PowerTouch.PowerButtonEnum.asdClickSound.asdCSDefault
        Me.PowerButton50.CornerRoundingLevel = "0;0;0;0"
        Me.PowerButton50.CornerStyle = "1;1;1;1"
        Me.PowerButton50.DisabledBorderColor = System.Drawing.Color.FromArgb(CType(11, Byte), CType(0, Byte), CType(0, Byte))
        Me.PowerButton50.DisabledFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.PowerButton50.DisabledGradient = True
        Me.PowerButton50.DownBorderColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(128, Byte))
        Me.PowerButton50.DownFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.PowerButton50.DownGradient = True
        Me.PowerButton50.DownGradientColor1 = System.Drawing.Color.FromArgb(CType(41, Byte), CType(93, Byte), CType(167, Byte))
        Me.PowerButton50.DownGradientColor2 = System.Drawing.Color.FromArgb(CType(91, Byte), CType(123, Byte), CType(167, Byte))
        Me.PowerButton50.DownGradientStyleVariant = Arcadia.PowerTouch.PowerButtonEnum.asdGradientStyleVariant.asdDarkGray
        Me.PowerButton50.FlatStyle = Arcadia.PowerTouch.PowerButtonEnum.asdFlatStyle.asdFSDefault
        Me.PowerButton50.Font = New System.Drawing.Font("Arial Narrow", 9.0!)
        Me.PowerButton50.ForeColor = System.Drawing.Color.LightBlue
        Me.PowerButton50.Gradient = True
        Me.PowerButton50.GradientColor1 = System.Drawing.Color.FromArgb(CType(31, Byte), CType(83, Byte), CType(127, Byte))
        Me.PowerButton50.GradientColor2 = System.Drawing.Color.FromArgb(CType(91, Byte), CType(123, Byte), CType(167, Byte))
        Me.PowerButton50.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.PowerButton50.Location = New System.Drawing.Point(8, 45)
        Me.PowerButton50.Menu = True
        Me.PowerButton50.MenuButtonStyle = Arcadia.PowerTouch.PowerButtonEnum.asdMenuButtonStyle.asdMBSDefault
        Me.PowerButton50.MenuSelectionBackColor = System.Drawing.Color.FromArgb(CType(106, Byte), CType(140, Byte), CType(203, Byte))
        Me.PowerButton50.MouseInBorderColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(128, Byte))
        Me.PowerButton50.MouseInBorderStyle = Arcadia.PowerTouch.PowerButtonEnum.asdBorderStyle.asdBSDefault
        Me.PowerButton50.MouseInFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.PowerButton50.MouseInGradient = True
        Me.PowerButton50.MouseInGradientColor1 = System.Drawing.Color.FromArgb(CType(41, Byte), CType(93, Byte), CType(167, Byte))
        Me.PowerButton50.MouseInGradientColor2 = System.Drawing.Color.FromArgb(CType(91, Byte), CType(123, Byte), CType(167, Byte))
        Me.PowerButton50.MouseInSound = Arcadia.PowerTouch.PowerButtonEnum.asdClickSound.asdCSDefault
        Me.PowerButton50.Name = "PowerButton50"
        Me.PowerButton50.ShowDefaultBorder = False
        Me.PowerButton50.ShowFocusBorder = False
        Me.PowerButton50.ShowMenuButtonTriangle = False
        Me.PowerButton50.Size = New System.Drawing.Size(328, 18)
        Me.PowerButton50.TabIndex = 247
        Me.PowerButton50.Text = "Solicitações Pendentes"
        Me.PowerButton50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PowerButton50.TextMargins = "0;0;0;0"
        Me.PowerButton50.TextWrap = True
        Me.PowerButton50.XPColorScheme = Arcadia.PowerTouch.PowerButtonEnum.asdXPColorScheme.asdXCSDefault
        '
        'ListView1
        '
        Me.ListView1.BackColor = System.Drawing.Color.FromArgb(CType(81, Byte), CType(123, Byte), CType(167, Byte))
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.ListView1.Font = New System.Drawing.Font("Arial Narrow", 9.0!)
        Me.ListView1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListView1.Location = New System.Drawing.Point(8, 62)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(328, 104)
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 246
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Impressões Pendentes"
        Me.ColumnHeader4.Width = 280
        '
        'BotaoFechar
        '
        Me.BotaoFechar.BackColor = System.Drawing.Color.Transparent
        Me.BotaoFechar.ForeColor = System.Drawing.SystemColors.Desktop
        Me.BotaoFechar.Image = Nothing
        Me.BotaoFechar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BotaoFechar.Location = New System.Drawing.Point(264, 8)
        Me.BotaoFechar.Name = "BotaoFechar"
        Me.BotaoFechar.TabIndex = 255
        Me.BotaoFechar.Text = "&Fechar"
        '
        'BotaoMinizar
        '
        Me.BotaoMinizar.BackColor = System.Drawing.Color.Transparent
        Me.BotaoMinizar.ForeColor = System.Drawing.SystemColors.Desktop
        Me.BotaoMinizar.Image = Nothing
        Me.BotaoMinizar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BotaoMinizar.Location = New System.Drawing.Point(8, 8)
        Me.BotaoMinizar.Name = "BotaoMinizar"
        Me.BotaoMinizar.TabIndex = 254
        Me.BotaoMinizar.Text = "&Minimizar"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 176)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(333, 48)
        Me.PictureBox1.TabIndex = 256
        Me.PictureBox1.TabStop = False
        '
        'FRM_Adm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(172, Byte), CType(204, Byte), CType(247, Byte))
        Me.ClientSize = New System.Drawing.Size(344, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.BotaoFechar)
        Me.Controls.Add(Me.BotaoMinizar)
        Me.Controls.Add(Me.PowerButton50)
        Me.Controls.Add(Me.ListView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FRM_Adm"
        Me.ShowInTaskbar = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents PowerButton50 As Arcadia.PowerTouch.PowerButton
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BotaoFechar As Stimulsoft.Controls.StiButton
    Friend WithEvents BotaoMinizar As Stimulsoft.Controls.StiButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
