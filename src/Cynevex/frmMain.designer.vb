<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits Cynevex.MyForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.KryptonManager1 = New ComponentFactory.Krypton.Toolkit.KryptonManager(Me.components)
        Me.KryptonPalette1 = New ComponentFactory.Krypton.Toolkit.KryptonPalette(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnAide = New ComponentFactory.Krypton.Toolkit.ButtonSpecAny()
        Me.btnMasquer = New ComponentFactory.Krypton.Toolkit.ButtonSpecAny()
        Me.btnActualiser = New ComponentFactory.Krypton.Toolkit.ButtonSpecAny()
        Me.btnAccueil = New ComponentFactory.Krypton.Toolkit.ButtonSpecAny()
        Me.btnOptions = New ComponentFactory.Krypton.Toolkit.ButtonSpecAny()
        Me.Browser = New System.Windows.Forms.WebBrowser()
        Me.KryptonPanel1 = New ComponentFactory.Krypton.Toolkit.KryptonPanel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblWait = New ComponentFactory.Krypton.Toolkit.KryptonLabel()
        Me.lblCheck = New System.Windows.Forms.ToolStripLabel()
        Me.lblImgCheck = New System.Windows.Forms.ToolStripLabel()
        Me.dropZoom = New System.Windows.Forms.ToolStripDropDownButton()
        Me.splitSound = New System.Windows.Forms.ToolStripSplitButton()
        Me.trbZoom = New ComponentFactory.Krypton.Toolkit.KryptonTrackBar()
        Me.txtCheck = New Cynevex.MyToolstripTextbox()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.trbSound = New ComponentFactory.Krypton.Toolkit.KryptonTrackBar()
        CType(Me.KryptonPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.KryptonPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'KryptonManager1
        '
        Me.KryptonManager1.GlobalPalette = Me.KryptonPalette1
        Me.KryptonManager1.GlobalPaletteMode = ComponentFactory.Krypton.Toolkit.PaletteModeManager.Custom
        Me.KryptonManager1.GlobalStrings.No = "Non"
        Me.KryptonManager1.GlobalStrings.Yes = "Oui"
        '
        'KryptonPalette1
        '
        Me.KryptonPalette1.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2010Black
        Me.KryptonPalette1.HeaderStyles.HeaderForm.StateCommon.Content.LongText.Font = New System.Drawing.Font("Lucida Sans Unicode", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KryptonPalette1.HeaderStyles.HeaderForm.StateCommon.Content.ShortText.Font = New System.Drawing.Font("Lucida Sans Unicode", 8.25!, System.Drawing.FontStyle.Bold)
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "Cynevex"
        Me.NotifyIcon1.Visible = True
        '
        'btnAide
        '
        Me.btnAide.Image = My.Resources.Resources.help
        Me.btnAide.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Cluster
        Me.btnAide.Text = "Aide"
        Me.btnAide.UniqueName = "7AB8EC29608946073187C6EB61FD0355"
        '
        'btnMasquer
        '
        Me.btnMasquer.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.RibbonExpand
        Me.btnMasquer.UniqueName = "905620E66FD74129F39CB96B92E6E855"
        '
        'btnActualiser
        '
        Me.btnActualiser.Image = My.Resources.Resources.refresh
        Me.btnActualiser.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Cluster
        Me.btnActualiser.Text = "Actualiser"
        Me.btnActualiser.UniqueName = "0D42490A7C05400317839A5F09A0EB95"
        '
        'btnAccueil
        '
        Me.btnAccueil.Image = My.Resources.Resources.home
        Me.btnAccueil.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Cluster
        Me.btnAccueil.Text = "Accueil"
        Me.btnAccueil.UniqueName = "31745A48EC4844ED8EA263BECCB9D148"
        '
        'btnOptions
        '
        Me.btnOptions.Image = My.Resources.Resources.cog
        Me.btnOptions.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Cluster
        Me.btnOptions.Text = "Options"
        Me.btnOptions.UniqueName = "FA8C2047B14547DBFE88CF3949420860"
        '
        'Browser
        '
        Me.Browser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Browser.IsWebBrowserContextMenuEnabled = False
        Me.Browser.Location = New System.Drawing.Point(0, 0)
        Me.Browser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Browser.Name = "Browser"
        Me.Browser.ScriptErrorsSuppressed = True
        Me.Browser.ScrollBarsEnabled = False
        Me.Browser.Size = New System.Drawing.Size(884, 615)
        Me.Browser.TabIndex = 2
        Me.Browser.Visible = False
        Me.Browser.WebBrowserShortcutsEnabled = False
        '
        'KryptonPanel1
        '
        Me.KryptonPanel1.Controls.Add(Me.PictureBox1)
        Me.KryptonPanel1.Controls.Add(Me.lblWait)
        Me.KryptonPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KryptonPanel1.Location = New System.Drawing.Point(0, 0)
        Me.KryptonPanel1.Name = "KryptonPanel1"
        Me.KryptonPanel1.Padding = New System.Windows.Forms.Padding(15, 21, 15, 15)
        Me.KryptonPanel1.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate
        Me.KryptonPanel1.Size = New System.Drawing.Size(884, 615)
        Me.KryptonPanel1.TabIndex = 3
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.bandeau
        Me.PictureBox1.Location = New System.Drawing.Point(27, 33)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(800, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'lblWait
        '
        Me.lblWait.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel
        Me.lblWait.Location = New System.Drawing.Point(27, 137)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(285, 23)
        Me.lblWait.StateCommon.Padding = New System.Windows.Forms.Padding(0)
        Me.lblWait.StateCommon.ShortText.Font = New System.Drawing.Font("Lucida Sans Unicode", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWait.TabIndex = 1
        Me.lblWait.Values.Text = "Chargement en cours, veuillez patienter..."
        '
        'lblCheck
        '
        Me.lblCheck.Name = "lblCheck"
        Me.lblCheck.Size = New System.Drawing.Size(44, 22)
        Me.lblCheck.Text = "Vérifier"
        Me.lblCheck.Visible = False
        '
        'lblImgCheck
        '
        Me.lblImgCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.lblImgCheck.Name = "lblImgCheck"
        Me.lblImgCheck.Size = New System.Drawing.Size(16, 22)
        Me.lblImgCheck.Text = "ToolStripLabel1"
        Me.lblImgCheck.Visible = False
        '
        'dropZoom
        '
        Me.dropZoom.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.dropZoom.Image = My.Resources.Resources.zoom
        Me.dropZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dropZoom.Name = "dropZoom"
        Me.dropZoom.Size = New System.Drawing.Size(68, 22)
        Me.dropZoom.Text = "Zoom"
        '
        'splitSound
        '
        Me.splitSound.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.splitSound.Image = CType(resources.GetObject("splitSound.Image"), System.Drawing.Image)
        Me.splitSound.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.splitSound.Name = "splitSound"
        Me.splitSound.Size = New System.Drawing.Size(129, 22)
        Me.splitSound.Text = "ToolStripButton1"
        '
        'trbZoom
        '
        Me.trbZoom.BackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate
        Me.trbZoom.DrawBackground = True
        Me.trbZoom.LargeChange = 50
        Me.trbZoom.Location = New System.Drawing.Point(474, 296)
        Me.trbZoom.Margin = New System.Windows.Forms.Padding(2, 3, 3, 3)
        Me.trbZoom.Maximum = 1200
        Me.trbZoom.Minimum = 1000
        Me.trbZoom.Name = "trbZoom"
        Me.trbZoom.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2010Silver
        Me.trbZoom.Size = New System.Drawing.Size(100, 15)
        Me.trbZoom.TabIndex = 4
        Me.trbZoom.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trbZoom.TrackBarSize = ComponentFactory.Krypton.Toolkit.PaletteTrackBarSize.Small
        Me.trbZoom.Value = 1000
        '
        'txtCheck
        '
        Me.txtCheck.AutoSize = False
        Me.txtCheck.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCheck.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCheck.Margin = New System.Windows.Forms.Padding(3, 2, 3, 0)
        Me.txtCheck.MaxLength = 13
        Me.txtCheck.Name = "txtCheck"
        Me.txtCheck.ShortcutsEnabled = False
        Me.txtCheck.Size = New System.Drawing.Size(150, 15)
        '
        'StatusBar
        '
        Me.StatusBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.StatusBar.DataBindings.Add(New System.Windows.Forms.Binding("Visible", My.MySettings.Default, "ShowStatusbar", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.StatusBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.StatusBar.Location = New System.Drawing.Point(0, 615)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(884, 22)
        Me.StatusBar.SizingGrip = False
        Me.StatusBar.TabIndex = 1
        Me.StatusBar.Text = "StatusStrip1"
        Me.StatusBar.Visible = My.MySettings.Default.ShowStatusbar
        '
        'trbSound
        '
        Me.trbSound.BackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate
        Me.trbSound.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "Volume", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.trbSound.DrawBackground = True
        Me.trbSound.LargeChange = 20
        Me.trbSound.Location = New System.Drawing.Point(439, 252)
        Me.trbSound.Margin = New System.Windows.Forms.Padding(2, 3, 0, 3)
        Me.trbSound.Maximum = 100
        Me.trbSound.Name = "trbSound"
        Me.trbSound.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2010Silver
        Me.trbSound.Size = New System.Drawing.Size(100, 15)
        Me.trbSound.TabIndex = 5
        Me.trbSound.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trbSound.TrackBarSize = ComponentFactory.Krypton.Toolkit.PaletteTrackBarSize.Small
        Me.trbSound.Value = My.MySettings.Default.Volume
        Me.trbSound.Visible = False
        Me.trbSound.VolumeControl = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ButtonSpecs.AddRange(New ComponentFactory.Krypton.Toolkit.ButtonSpecAny() {Me.btnAide, Me.btnOptions, Me.btnActualiser, Me.btnAccueil, Me.btnMasquer})
        Me.ClientSize = New System.Drawing.Size(884, 637)
        Me.Controls.Add(Me.Browser)
        Me.Controls.Add(Me.KryptonPanel1)
        Me.Controls.Add(Me.StatusBar)
        Me.Font = New System.Drawing.Font("Lucida Sans Unicode", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(900, 675)
        Me.Name = "frmMain"
        Me.StateCommon.Header.Content.LongText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near
        Me.Text = "Cynevex"
        Me.TextExtra = ""
        CType(Me.KryptonPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.KryptonPanel1.ResumeLayout(False)
        Me.KryptonPanel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents KryptonManager1 As ComponentFactory.Krypton.Toolkit.KryptonManager
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents btnAide As ComponentFactory.Krypton.Toolkit.ButtonSpecAny
    Friend WithEvents btnMasquer As ComponentFactory.Krypton.Toolkit.ButtonSpecAny
    Friend WithEvents btnActualiser As ComponentFactory.Krypton.Toolkit.ButtonSpecAny
    Friend WithEvents btnAccueil As ComponentFactory.Krypton.Toolkit.ButtonSpecAny
    Friend WithEvents btnOptions As ComponentFactory.Krypton.Toolkit.ButtonSpecAny
    Friend WithEvents Browser As System.Windows.Forms.WebBrowser
    Friend WithEvents KryptonPanel1 As ComponentFactory.Krypton.Toolkit.KryptonPanel
    Friend WithEvents lblCheck As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtCheck As Cynevex.MyToolstripTextbox
    Friend WithEvents lblImgCheck As System.Windows.Forms.ToolStripLabel
    Friend WithEvents dropZoom As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents splitSound As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents trbSound As ComponentFactory.Krypton.Toolkit.KryptonTrackBar
    Friend WithEvents trbZoom As ComponentFactory.Krypton.Toolkit.KryptonTrackBar
    Friend WithEvents KryptonPalette1 As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents lblWait As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
