Partial Class frmBraviTor
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBraviTor))
        Me.tpgModels = New System.Windows.Forms.TabPage()
        Me.btnModelBrowse = New System.Windows.Forms.Button()
        Me.tbxModelDir = New System.Windows.Forms.TextBox()
        Me.lblModelDirectory = New System.Windows.Forms.Label()
        Me.btnHeader = New System.Windows.Forms.Button()
        Me.gbxValueFilter = New System.Windows.Forms.GroupBox()
        Me.chkEnableFilter = New System.Windows.Forms.CheckBox()
        Me.radOR = New System.Windows.Forms.RadioButton()
        Me.radAND = New System.Windows.Forms.RadioButton()
        Me.gbxValueFilter2 = New System.Windows.Forms.GroupBox()
        Me.tbxFilter2 = New System.Windows.Forms.TextBox()
        Me.lblValueFilter2 = New System.Windows.Forms.Label()
        Me.cboFilter2 = New System.Windows.Forms.ComboBox()
        Me.gbxValueFilter1 = New System.Windows.Forms.GroupBox()
        Me.tbxFilter1 = New System.Windows.Forms.TextBox()
        Me.lblValueFilter1 = New System.Windows.Forms.Label()
        Me.cboFilter1 = New System.Windows.Forms.ComboBox()
        Me.cbxModels = New System.Windows.Forms.CheckedListBox()
        Me.lblAvailableModels = New System.Windows.Forms.Label()
        Me.tpgDatabase = New System.Windows.Forms.TabPage()
        Me.gbxAlmanac = New System.Windows.Forms.GroupBox()
        Me.btnViewDB = New System.Windows.Forms.Button()
        Me.cboDatabases = New System.Windows.Forms.ComboBox()
        Me.gbxTemporalResolution = New System.Windows.Forms.GroupBox()
        Me.radDay = New System.Windows.Forms.RadioButton()
        Me.numDays = New System.Windows.Forms.NumericUpDown()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.radMultipulDays = New System.Windows.Forms.RadioButton()
        Me.gbxDateRange = New System.Windows.Forms.GroupBox()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.lblDateStart = New System.Windows.Forms.Label()
        Me.lblDateEnd = New System.Windows.Forms.Label()
        Me.TC = New System.Windows.Forms.TabControl()
        Me.tpgProducts = New System.Windows.Forms.TabPage()
        Me.gbxMaximumConsecutiveDurationDays = New System.Windows.Forms.GroupBox()
        Me.dgvCMDDProducts = New System.Windows.Forms.DataGridView()
        Me.colCMDDChecked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colCMDDProduct = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxDuration = New System.Windows.Forms.GroupBox()
        Me.dgvDDProducts = New System.Windows.Forms.DataGridView()
        Me.chkModelOutputForEachTimeStep = New System.Windows.Forms.CheckBox()
        Me.chkModelParameters = New System.Windows.Forms.CheckBox()
        Me.tpgOutPut = New System.Windows.Forms.TabPage()
        Me.tbxLog = New System.Windows.Forms.TextBox()
        Me.lblLog = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.tbxDir = New System.Windows.Forms.TextBox()
        Me.PB1 = New System.Windows.Forms.ProgressBar()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblMsg1 = New System.Windows.Forms.Label()
        Me.lblOutputDir = New System.Windows.Forms.Label()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.colDDChecked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDDProduct = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tpgModels.SuspendLayout()
        Me.gbxValueFilter.SuspendLayout()
        Me.gbxValueFilter2.SuspendLayout()
        Me.gbxValueFilter1.SuspendLayout()
        Me.tpgDatabase.SuspendLayout()
        Me.gbxAlmanac.SuspendLayout()
        Me.gbxTemporalResolution.SuspendLayout()
        CType(Me.numDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxDateRange.SuspendLayout()
        Me.TC.SuspendLayout()
        Me.tpgProducts.SuspendLayout()
        Me.gbxMaximumConsecutiveDurationDays.SuspendLayout()
        CType(Me.dgvCMDDProducts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxDuration.SuspendLayout()
        CType(Me.dgvDDProducts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgOutPut.SuspendLayout()
        Me.SuspendLayout()
        '
        'tpgModels
        '
        Me.tpgModels.BackColor = System.Drawing.SystemColors.Control
        Me.tpgModels.Controls.Add(Me.btnModelBrowse)
        Me.tpgModels.Controls.Add(Me.tbxModelDir)
        Me.tpgModels.Controls.Add(Me.lblModelDirectory)
        Me.tpgModels.Controls.Add(Me.btnHeader)
        Me.tpgModels.Controls.Add(Me.gbxValueFilter)
        Me.tpgModels.Controls.Add(Me.cbxModels)
        Me.tpgModels.Controls.Add(Me.lblAvailableModels)
        Me.tpgModels.Location = New System.Drawing.Point(4, 25)
        Me.tpgModels.Margin = New System.Windows.Forms.Padding(4)
        Me.tpgModels.Name = "tpgModels"
        Me.tpgModels.Padding = New System.Windows.Forms.Padding(4)
        Me.tpgModels.Size = New System.Drawing.Size(408, 467)
        Me.tpgModels.TabIndex = 1
        Me.tpgModels.Text = "Model"
        '
        'btnModelBrowse
        '
        Me.btnModelBrowse.Location = New System.Drawing.Point(267, 55)
        Me.btnModelBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.btnModelBrowse.Name = "btnModelBrowse"
        Me.btnModelBrowse.Size = New System.Drawing.Size(128, 32)
        Me.btnModelBrowse.TabIndex = 26
        Me.btnModelBrowse.Text = "Browse"
        Me.btnModelBrowse.UseVisualStyleBackColor = True
        '
        'tbxModelDir
        '
        Me.tbxModelDir.BackColor = System.Drawing.SystemColors.Window
        Me.tbxModelDir.Location = New System.Drawing.Point(11, 25)
        Me.tbxModelDir.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxModelDir.Name = "tbxModelDir"
        Me.tbxModelDir.ReadOnly = True
        Me.tbxModelDir.Size = New System.Drawing.Size(383, 22)
        Me.tbxModelDir.TabIndex = 25
        '
        'lblModelDirectory
        '
        Me.lblModelDirectory.AutoSize = True
        Me.lblModelDirectory.Location = New System.Drawing.Point(11, 5)
        Me.lblModelDirectory.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModelDirectory.Name = "lblModelDirectory"
        Me.lblModelDirectory.Size = New System.Drawing.Size(111, 17)
        Me.lblModelDirectory.TabIndex = 24
        Me.lblModelDirectory.Text = "Model Directory:"
        '
        'btnHeader
        '
        Me.btnHeader.Enabled = False
        Me.btnHeader.Location = New System.Drawing.Point(11, 240)
        Me.btnHeader.Margin = New System.Windows.Forms.Padding(4)
        Me.btnHeader.Name = "btnHeader"
        Me.btnHeader.Size = New System.Drawing.Size(384, 32)
        Me.btnHeader.TabIndex = 23
        Me.btnHeader.Text = "View Model Description File"
        Me.btnHeader.UseVisualStyleBackColor = True
        '
        'gbxValueFilter
        '
        Me.gbxValueFilter.Controls.Add(Me.chkEnableFilter)
        Me.gbxValueFilter.Controls.Add(Me.radOR)
        Me.gbxValueFilter.Controls.Add(Me.radAND)
        Me.gbxValueFilter.Controls.Add(Me.gbxValueFilter2)
        Me.gbxValueFilter.Controls.Add(Me.gbxValueFilter1)
        Me.gbxValueFilter.Location = New System.Drawing.Point(11, 279)
        Me.gbxValueFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter.Name = "gbxValueFilter"
        Me.gbxValueFilter.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter.Size = New System.Drawing.Size(384, 181)
        Me.gbxValueFilter.TabIndex = 22
        Me.gbxValueFilter.TabStop = False
        Me.gbxValueFilter.Text = "Model Output Filter:"
        '
        'chkEnableFilter
        '
        Me.chkEnableFilter.AutoSize = True
        Me.chkEnableFilter.Checked = True
        Me.chkEnableFilter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnableFilter.Location = New System.Drawing.Point(29, 31)
        Me.chkEnableFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.chkEnableFilter.Name = "chkEnableFilter"
        Me.chkEnableFilter.Size = New System.Drawing.Size(156, 21)
        Me.chkEnableFilter.TabIndex = 25
        Me.chkEnableFilter.Text = "Enable Output Filter"
        Me.chkEnableFilter.UseVisualStyleBackColor = True
        '
        'radOR
        '
        Me.radOR.AutoSize = True
        Me.radOR.Enabled = False
        Me.radOR.Location = New System.Drawing.Point(197, 106)
        Me.radOR.Margin = New System.Windows.Forms.Padding(4)
        Me.radOR.Name = "radOR"
        Me.radOR.Size = New System.Drawing.Size(50, 21)
        Me.radOR.TabIndex = 24
        Me.radOR.Text = "OR"
        Me.radOR.UseVisualStyleBackColor = True
        '
        'radAND
        '
        Me.radAND.AutoSize = True
        Me.radAND.Checked = True
        Me.radAND.Enabled = False
        Me.radAND.Location = New System.Drawing.Point(125, 106)
        Me.radAND.Margin = New System.Windows.Forms.Padding(4)
        Me.radAND.Name = "radAND"
        Me.radAND.Size = New System.Drawing.Size(58, 21)
        Me.radAND.TabIndex = 23
        Me.radAND.TabStop = True
        Me.radAND.Text = "AND"
        Me.radAND.UseVisualStyleBackColor = True
        '
        'gbxValueFilter2
        '
        Me.gbxValueFilter2.Controls.Add(Me.tbxFilter2)
        Me.gbxValueFilter2.Controls.Add(Me.lblValueFilter2)
        Me.gbxValueFilter2.Controls.Add(Me.cboFilter2)
        Me.gbxValueFilter2.Location = New System.Drawing.Point(9, 123)
        Me.gbxValueFilter2.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter2.Name = "gbxValueFilter2"
        Me.gbxValueFilter2.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter2.Size = New System.Drawing.Size(367, 47)
        Me.gbxValueFilter2.TabIndex = 22
        Me.gbxValueFilter2.TabStop = False
        '
        'tbxFilter2
        '
        Me.tbxFilter2.Location = New System.Drawing.Point(167, 15)
        Me.tbxFilter2.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxFilter2.Name = "tbxFilter2"
        Me.tbxFilter2.Size = New System.Drawing.Size(73, 22)
        Me.tbxFilter2.TabIndex = 11
        '
        'lblValueFilter2
        '
        Me.lblValueFilter2.AutoSize = True
        Me.lblValueFilter2.Location = New System.Drawing.Point(16, 18)
        Me.lblValueFilter2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValueFilter2.Name = "lblValueFilter2"
        Me.lblValueFilter2.Size = New System.Drawing.Size(44, 17)
        Me.lblValueFilter2.TabIndex = 9
        Me.lblValueFilter2.Text = "Value"
        '
        'cboFilter2
        '
        Me.cboFilter2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter2.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cboFilter2.FormattingEnabled = True
        Me.cboFilter2.Items.AddRange(New Object() {" ", ">", ">=", "<", "<=", "=", "<>"})
        Me.cboFilter2.Location = New System.Drawing.Point(84, 14)
        Me.cboFilter2.Margin = New System.Windows.Forms.Padding(4)
        Me.cboFilter2.Name = "cboFilter2"
        Me.cboFilter2.Size = New System.Drawing.Size(59, 25)
        Me.cboFilter2.TabIndex = 10
        '
        'gbxValueFilter1
        '
        Me.gbxValueFilter1.Controls.Add(Me.tbxFilter1)
        Me.gbxValueFilter1.Controls.Add(Me.lblValueFilter1)
        Me.gbxValueFilter1.Controls.Add(Me.cboFilter1)
        Me.gbxValueFilter1.Location = New System.Drawing.Point(9, 57)
        Me.gbxValueFilter1.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter1.Name = "gbxValueFilter1"
        Me.gbxValueFilter1.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxValueFilter1.Size = New System.Drawing.Size(367, 46)
        Me.gbxValueFilter1.TabIndex = 21
        Me.gbxValueFilter1.TabStop = False
        '
        'tbxFilter1
        '
        Me.tbxFilter1.Location = New System.Drawing.Point(167, 14)
        Me.tbxFilter1.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxFilter1.Name = "tbxFilter1"
        Me.tbxFilter1.Size = New System.Drawing.Size(73, 22)
        Me.tbxFilter1.TabIndex = 11
        Me.tbxFilter1.Text = "0"
        '
        'lblValueFilter1
        '
        Me.lblValueFilter1.AutoSize = True
        Me.lblValueFilter1.Location = New System.Drawing.Point(16, 17)
        Me.lblValueFilter1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValueFilter1.Name = "lblValueFilter1"
        Me.lblValueFilter1.Size = New System.Drawing.Size(44, 17)
        Me.lblValueFilter1.TabIndex = 9
        Me.lblValueFilter1.Text = "Value"
        '
        'cboFilter1
        '
        Me.cboFilter1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cboFilter1.FormattingEnabled = True
        Me.cboFilter1.Items.AddRange(New Object() {">", ">=", "<", "<=", "=", "<>"})
        Me.cboFilter1.Location = New System.Drawing.Point(84, 12)
        Me.cboFilter1.Margin = New System.Windows.Forms.Padding(4)
        Me.cboFilter1.Name = "cboFilter1"
        Me.cboFilter1.Size = New System.Drawing.Size(59, 25)
        Me.cboFilter1.TabIndex = 10
        '
        'cbxModels
        '
        Me.cbxModels.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxModels.CheckOnClick = True
        Me.cbxModels.FormattingEnabled = True
        Me.cbxModels.Location = New System.Drawing.Point(11, 95)
        Me.cbxModels.Margin = New System.Windows.Forms.Padding(4)
        Me.cbxModels.Name = "cbxModels"
        Me.cbxModels.ScrollAlwaysVisible = True
        Me.cbxModels.Size = New System.Drawing.Size(383, 123)
        Me.cbxModels.TabIndex = 0
        '
        'lblAvailableModels
        '
        Me.lblAvailableModels.AutoSize = True
        Me.lblAvailableModels.Location = New System.Drawing.Point(11, 73)
        Me.lblAvailableModels.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAvailableModels.Name = "lblAvailableModels"
        Me.lblAvailableModels.Size = New System.Drawing.Size(118, 17)
        Me.lblAvailableModels.TabIndex = 1
        Me.lblAvailableModels.Text = "Available Models:"
        '
        'tpgDatabase
        '
        Me.tpgDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.tpgDatabase.Controls.Add(Me.gbxAlmanac)
        Me.tpgDatabase.Controls.Add(Me.gbxTemporalResolution)
        Me.tpgDatabase.Controls.Add(Me.gbxDateRange)
        Me.tpgDatabase.Location = New System.Drawing.Point(4, 25)
        Me.tpgDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.tpgDatabase.Name = "tpgDatabase"
        Me.tpgDatabase.Padding = New System.Windows.Forms.Padding(4)
        Me.tpgDatabase.Size = New System.Drawing.Size(408, 467)
        Me.tpgDatabase.TabIndex = 0
        Me.tpgDatabase.Text = "Database"
        '
        'gbxAlmanac
        '
        Me.gbxAlmanac.Controls.Add(Me.btnViewDB)
        Me.gbxAlmanac.Controls.Add(Me.cboDatabases)
        Me.gbxAlmanac.Location = New System.Drawing.Point(16, 7)
        Me.gbxAlmanac.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxAlmanac.Name = "gbxAlmanac"
        Me.gbxAlmanac.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxAlmanac.Size = New System.Drawing.Size(379, 126)
        Me.gbxAlmanac.TabIndex = 25
        Me.gbxAlmanac.TabStop = False
        Me.gbxAlmanac.Text = "Database:"
        '
        'btnViewDB
        '
        Me.btnViewDB.Enabled = False
        Me.btnViewDB.Location = New System.Drawing.Point(29, 74)
        Me.btnViewDB.Margin = New System.Windows.Forms.Padding(4)
        Me.btnViewDB.Name = "btnViewDB"
        Me.btnViewDB.Size = New System.Drawing.Size(321, 32)
        Me.btnViewDB.TabIndex = 24
        Me.btnViewDB.Text = "View Database"
        Me.btnViewDB.UseVisualStyleBackColor = True
        '
        'cboDatabases
        '
        Me.cboDatabases.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDatabases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabases.FormattingEnabled = True
        Me.cboDatabases.Location = New System.Drawing.Point(29, 36)
        Me.cboDatabases.Margin = New System.Windows.Forms.Padding(4)
        Me.cboDatabases.Name = "cboDatabases"
        Me.cboDatabases.Size = New System.Drawing.Size(320, 24)
        Me.cboDatabases.TabIndex = 7
        '
        'gbxTemporalResolution
        '
        Me.gbxTemporalResolution.Controls.Add(Me.radDay)
        Me.gbxTemporalResolution.Controls.Add(Me.numDays)
        Me.gbxTemporalResolution.Controls.Add(Me.lblDays)
        Me.gbxTemporalResolution.Controls.Add(Me.radMultipulDays)
        Me.gbxTemporalResolution.Location = New System.Drawing.Point(16, 304)
        Me.gbxTemporalResolution.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxTemporalResolution.Name = "gbxTemporalResolution"
        Me.gbxTemporalResolution.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxTemporalResolution.Size = New System.Drawing.Size(379, 150)
        Me.gbxTemporalResolution.TabIndex = 23
        Me.gbxTemporalResolution.TabStop = False
        Me.gbxTemporalResolution.Text = "Time Step:"
        '
        'radDay
        '
        Me.radDay.AutoSize = True
        Me.radDay.Checked = True
        Me.radDay.Location = New System.Drawing.Point(29, 39)
        Me.radDay.Margin = New System.Windows.Forms.Padding(4)
        Me.radDay.Name = "radDay"
        Me.radDay.Size = New System.Drawing.Size(60, 21)
        Me.radDay.TabIndex = 3
        Me.radDay.TabStop = True
        Me.radDay.Text = "Daily"
        Me.radDay.UseVisualStyleBackColor = True
        '
        'numDays
        '
        Me.numDays.Enabled = False
        Me.numDays.Location = New System.Drawing.Point(81, 101)
        Me.numDays.Margin = New System.Windows.Forms.Padding(4)
        Me.numDays.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numDays.Name = "numDays"
        Me.numDays.Size = New System.Drawing.Size(55, 22)
        Me.numDays.TabIndex = 0
        Me.numDays.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.Enabled = False
        Me.lblDays.Location = New System.Drawing.Point(139, 103)
        Me.lblDays.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(38, 17)
        Me.lblDays.TabIndex = 2
        Me.lblDays.Text = "days"
        '
        'radMultipulDays
        '
        Me.radMultipulDays.AutoSize = True
        Me.radMultipulDays.Location = New System.Drawing.Point(29, 71)
        Me.radMultipulDays.Margin = New System.Windows.Forms.Padding(4)
        Me.radMultipulDays.Name = "radMultipulDays"
        Me.radMultipulDays.Size = New System.Drawing.Size(235, 21)
        Me.radMultipulDays.TabIndex = 4
        Me.radMultipulDays.TabStop = True
        Me.radMultipulDays.Text = "Avergage on an interval of every"
        Me.radMultipulDays.UseVisualStyleBackColor = True
        '
        'gbxDateRange
        '
        Me.gbxDateRange.Controls.Add(Me.dtpEnd)
        Me.gbxDateRange.Controls.Add(Me.dtpStart)
        Me.gbxDateRange.Controls.Add(Me.lblDateStart)
        Me.gbxDateRange.Controls.Add(Me.lblDateEnd)
        Me.gbxDateRange.Location = New System.Drawing.Point(16, 140)
        Me.gbxDateRange.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxDateRange.Name = "gbxDateRange"
        Me.gbxDateRange.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxDateRange.Size = New System.Drawing.Size(379, 156)
        Me.gbxDateRange.TabIndex = 22
        Me.gbxDateRange.TabStop = False
        Me.gbxDateRange.Text = "Date Range:"
        '
        'dtpEnd
        '
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpEnd.Location = New System.Drawing.Point(29, 112)
        Me.dtpEnd.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(320, 22)
        Me.dtpEnd.TabIndex = 13
        '
        'dtpStart
        '
        Me.dtpStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStart.Location = New System.Drawing.Point(29, 53)
        Me.dtpStart.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpStart.Name = "dtpStart"
        Me.dtpStart.Size = New System.Drawing.Size(320, 22)
        Me.dtpStart.TabIndex = 12
        '
        'lblDateStart
        '
        Me.lblDateStart.AutoSize = True
        Me.lblDateStart.Location = New System.Drawing.Point(25, 33)
        Me.lblDateStart.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDateStart.Name = "lblDateStart"
        Me.lblDateStart.Size = New System.Drawing.Size(74, 17)
        Me.lblDateStart.TabIndex = 10
        Me.lblDateStart.Text = "Start date:"
        '
        'lblDateEnd
        '
        Me.lblDateEnd.AutoSize = True
        Me.lblDateEnd.Location = New System.Drawing.Point(25, 91)
        Me.lblDateEnd.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDateEnd.Name = "lblDateEnd"
        Me.lblDateEnd.Size = New System.Drawing.Size(69, 17)
        Me.lblDateEnd.TabIndex = 11
        Me.lblDateEnd.Text = "End date:"
        '
        'TC
        '
        Me.TC.Controls.Add(Me.tpgModels)
        Me.TC.Controls.Add(Me.tpgDatabase)
        Me.TC.Controls.Add(Me.tpgProducts)
        Me.TC.Controls.Add(Me.tpgOutPut)
        Me.TC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TC.Location = New System.Drawing.Point(0, 0)
        Me.TC.Margin = New System.Windows.Forms.Padding(4)
        Me.TC.Name = "TC"
        Me.TC.SelectedIndex = 0
        Me.TC.Size = New System.Drawing.Size(416, 496)
        Me.TC.TabIndex = 4
        '
        'tpgProducts
        '
        Me.tpgProducts.BackColor = System.Drawing.SystemColors.Control
        Me.tpgProducts.Controls.Add(Me.gbxMaximumConsecutiveDurationDays)
        Me.tpgProducts.Controls.Add(Me.gbxDuration)
        Me.tpgProducts.Controls.Add(Me.chkModelOutputForEachTimeStep)
        Me.tpgProducts.Controls.Add(Me.chkModelParameters)
        Me.tpgProducts.Location = New System.Drawing.Point(4, 25)
        Me.tpgProducts.Margin = New System.Windows.Forms.Padding(4)
        Me.tpgProducts.Name = "tpgProducts"
        Me.tpgProducts.Size = New System.Drawing.Size(408, 467)
        Me.tpgProducts.TabIndex = 3
        Me.tpgProducts.Text = "Products"
        '
        'gbxMaximumConsecutiveDurationDays
        '
        Me.gbxMaximumConsecutiveDurationDays.Controls.Add(Me.dgvCMDDProducts)
        Me.gbxMaximumConsecutiveDurationDays.Location = New System.Drawing.Point(11, 208)
        Me.gbxMaximumConsecutiveDurationDays.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxMaximumConsecutiveDurationDays.Name = "gbxMaximumConsecutiveDurationDays"
        Me.gbxMaximumConsecutiveDurationDays.Padding = New System.Windows.Forms.Padding(13, 6, 13, 12)
        Me.gbxMaximumConsecutiveDurationDays.Size = New System.Drawing.Size(379, 186)
        Me.gbxMaximumConsecutiveDurationDays.TabIndex = 29
        Me.gbxMaximumConsecutiveDurationDays.TabStop = False
        Me.gbxMaximumConsecutiveDurationDays.Text = "Maximum Consecutive Duration Days (MCDD)"
        '
        'dgvCMDDProducts
        '
        Me.dgvCMDDProducts.AllowUserToAddRows = False
        Me.dgvCMDDProducts.AllowUserToDeleteRows = False
        Me.dgvCMDDProducts.AllowUserToResizeColumns = False
        Me.dgvCMDDProducts.AllowUserToResizeRows = False
        Me.dgvCMDDProducts.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvCMDDProducts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCMDDProducts.ColumnHeadersVisible = False
        Me.dgvCMDDProducts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCMDDChecked, Me.colCMDDProduct})
        Me.dgvCMDDProducts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCMDDProducts.Location = New System.Drawing.Point(13, 21)
        Me.dgvCMDDProducts.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvCMDDProducts.MultiSelect = False
        Me.dgvCMDDProducts.Name = "dgvCMDDProducts"
        Me.dgvCMDDProducts.RowHeadersVisible = False
        Me.dgvCMDDProducts.Size = New System.Drawing.Size(353, 153)
        Me.dgvCMDDProducts.TabIndex = 27
        '
        'colCMDDChecked
        '
        Me.colCMDDChecked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colCMDDChecked.FillWeight = 15.0!
        Me.colCMDDChecked.HeaderText = "Checked"
        Me.colCMDDChecked.Name = "colCMDDChecked"
        Me.colCMDDChecked.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'colCMDDProduct
        '
        Me.colCMDDProduct.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colCMDDProduct.FillWeight = 85.0!
        Me.colCMDDProduct.HeaderText = "Product"
        Me.colCMDDProduct.Name = "colCMDDProduct"
        Me.colCMDDProduct.ReadOnly = True
        Me.colCMDDProduct.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colCMDDProduct.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'gbxDuration
        '
        Me.gbxDuration.Controls.Add(Me.dgvDDProducts)
        Me.gbxDuration.Location = New System.Drawing.Point(8, 12)
        Me.gbxDuration.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxDuration.Name = "gbxDuration"
        Me.gbxDuration.Padding = New System.Windows.Forms.Padding(13, 6, 13, 12)
        Me.gbxDuration.Size = New System.Drawing.Size(381, 188)
        Me.gbxDuration.TabIndex = 28
        Me.gbxDuration.TabStop = False
        Me.gbxDuration.Text = "Duration Days (DD)"
        '
        'dgvDDProducts
        '
        Me.dgvDDProducts.AllowUserToAddRows = False
        Me.dgvDDProducts.AllowUserToDeleteRows = False
        Me.dgvDDProducts.AllowUserToResizeColumns = False
        Me.dgvDDProducts.AllowUserToResizeRows = False
        Me.dgvDDProducts.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvDDProducts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDDProducts.ColumnHeadersVisible = False
        Me.dgvDDProducts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDDChecked, Me.colDDProduct})
        Me.dgvDDProducts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDDProducts.Location = New System.Drawing.Point(13, 21)
        Me.dgvDDProducts.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvDDProducts.MultiSelect = False
        Me.dgvDDProducts.Name = "dgvDDProducts"
        Me.dgvDDProducts.RowHeadersVisible = False
        Me.dgvDDProducts.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvDDProducts.Size = New System.Drawing.Size(355, 155)
        Me.dgvDDProducts.TabIndex = 26
        '
        'chkModelOutputForEachTimeStep
        '
        Me.chkModelOutputForEachTimeStep.AutoSize = True
        Me.chkModelOutputForEachTimeStep.Location = New System.Drawing.Point(11, 430)
        Me.chkModelOutputForEachTimeStep.Margin = New System.Windows.Forms.Padding(4)
        Me.chkModelOutputForEachTimeStep.Name = "chkModelOutputForEachTimeStep"
        Me.chkModelOutputForEachTimeStep.Size = New System.Drawing.Size(248, 21)
        Me.chkModelOutputForEachTimeStep.TabIndex = 25
        Me.chkModelOutputForEachTimeStep.Text = "Model Output For Each Time Step "
        Me.chkModelOutputForEachTimeStep.UseVisualStyleBackColor = True
        '
        'chkModelParameters
        '
        Me.chkModelParameters.AutoSize = True
        Me.chkModelParameters.Location = New System.Drawing.Point(11, 401)
        Me.chkModelParameters.Margin = New System.Windows.Forms.Padding(4)
        Me.chkModelParameters.Name = "chkModelParameters"
        Me.chkModelParameters.Size = New System.Drawing.Size(145, 21)
        Me.chkModelParameters.TabIndex = 24
        Me.chkModelParameters.Text = "Model Parameters"
        Me.chkModelParameters.UseVisualStyleBackColor = True
        '
        'tpgOutPut
        '
        Me.tpgOutPut.BackColor = System.Drawing.SystemColors.Control
        Me.tpgOutPut.Controls.Add(Me.tbxLog)
        Me.tpgOutPut.Controls.Add(Me.lblLog)
        Me.tpgOutPut.Controls.Add(Me.btnBrowse)
        Me.tpgOutPut.Controls.Add(Me.tbxDir)
        Me.tpgOutPut.Controls.Add(Me.PB1)
        Me.tpgOutPut.Controls.Add(Me.btnOK)
        Me.tpgOutPut.Controls.Add(Me.lblMsg1)
        Me.tpgOutPut.Controls.Add(Me.lblOutputDir)
        Me.tpgOutPut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpgOutPut.Location = New System.Drawing.Point(4, 25)
        Me.tpgOutPut.Margin = New System.Windows.Forms.Padding(4)
        Me.tpgOutPut.Name = "tpgOutPut"
        Me.tpgOutPut.Size = New System.Drawing.Size(408, 467)
        Me.tpgOutPut.TabIndex = 2
        Me.tpgOutPut.Text = "Output/Log"
        '
        'tbxLog
        '
        Me.tbxLog.BackColor = System.Drawing.SystemColors.Window
        Me.tbxLog.Location = New System.Drawing.Point(11, 33)
        Me.tbxLog.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxLog.Multiline = True
        Me.tbxLog.Name = "tbxLog"
        Me.tbxLog.ReadOnly = True
        Me.tbxLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbxLog.Size = New System.Drawing.Size(383, 234)
        Me.tbxLog.TabIndex = 9
        Me.tbxLog.WordWrap = False
        '
        'lblLog
        '
        Me.lblLog.AutoSize = True
        Me.lblLog.Location = New System.Drawing.Point(7, 14)
        Me.lblLog.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLog.Name = "lblLog"
        Me.lblLog.Size = New System.Drawing.Size(36, 17)
        Me.lblLog.TabIndex = 8
        Me.lblLog.Text = "Log:"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(292, 335)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(103, 36)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'tbxDir
        '
        Me.tbxDir.BackColor = System.Drawing.SystemColors.Window
        Me.tbxDir.Location = New System.Drawing.Point(11, 304)
        Me.tbxDir.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxDir.Name = "tbxDir"
        Me.tbxDir.ReadOnly = True
        Me.tbxDir.Size = New System.Drawing.Size(383, 22)
        Me.tbxDir.TabIndex = 5
        '
        'PB1
        '
        Me.PB1.Location = New System.Drawing.Point(4, 448)
        Me.PB1.Margin = New System.Windows.Forms.Padding(4)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(397, 10)
        Me.PB1.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(4, 379)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(397, 36)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblMsg1
        '
        Me.lblMsg1.AutoSize = True
        Me.lblMsg1.Location = New System.Drawing.Point(11, 425)
        Me.lblMsg1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg1.Name = "lblMsg1"
        Me.lblMsg1.Size = New System.Drawing.Size(0, 17)
        Me.lblMsg1.TabIndex = 1
        '
        'lblOutputDir
        '
        Me.lblOutputDir.AutoSize = True
        Me.lblOutputDir.Location = New System.Drawing.Point(11, 284)
        Me.lblOutputDir.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOutputDir.Name = "lblOutputDir"
        Me.lblOutputDir.Size = New System.Drawing.Size(116, 17)
        Me.lblOutputDir.TabIndex = 7
        Me.lblOutputDir.Text = "Output Directory:"
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'colDDChecked
        '
        Me.colDDChecked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDDChecked.FillWeight = 15.0!
        Me.colDDChecked.HeaderText = "Checked"
        Me.colDDChecked.Name = "colDDChecked"
        Me.colDDChecked.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'colDDProduct
        '
        Me.colDDProduct.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDDProduct.FillWeight = 85.0!
        Me.colDDProduct.HeaderText = "Product"
        Me.colDDProduct.Name = "colDDProduct"
        Me.colDDProduct.ReadOnly = True
        Me.colDDProduct.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colDDProduct.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmBraviTor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 496)
        Me.Controls.Add(Me.TC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBraviTor"
        Me.Text = "Connectivity and Inundation Tool"
        Me.tpgModels.ResumeLayout(False)
        Me.tpgModels.PerformLayout()
        Me.gbxValueFilter.ResumeLayout(False)
        Me.gbxValueFilter.PerformLayout()
        Me.gbxValueFilter2.ResumeLayout(False)
        Me.gbxValueFilter2.PerformLayout()
        Me.gbxValueFilter1.ResumeLayout(False)
        Me.gbxValueFilter1.PerformLayout()
        Me.tpgDatabase.ResumeLayout(False)
        Me.gbxAlmanac.ResumeLayout(False)
        Me.gbxTemporalResolution.ResumeLayout(False)
        Me.gbxTemporalResolution.PerformLayout()
        CType(Me.numDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxDateRange.ResumeLayout(False)
        Me.gbxDateRange.PerformLayout()
        Me.TC.ResumeLayout(False)
        Me.tpgProducts.ResumeLayout(False)
        Me.tpgProducts.PerformLayout()
        Me.gbxMaximumConsecutiveDurationDays.ResumeLayout(False)
        CType(Me.dgvCMDDProducts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxDuration.ResumeLayout(False)
        CType(Me.dgvDDProducts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgOutPut.ResumeLayout(False)
        Me.tpgOutPut.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
