<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
  Inherits System.Windows.Forms.Form

  'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

  'Windows フォーム デザイナーで必要です。
  Private components As System.ComponentModel.IContainer

  'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
  'Windows フォーム デザイナーを使用して変更できます。  
  'コード エディターを使って変更しないでください。
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
    Me.WebMain = New Microsoft.Web.WebView2.WinForms.WebView2()
    Me.TBarMain = New System.Windows.Forms.ToolStrip()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.TsComboUrl = New System.Windows.Forms.ToolStripComboBox()
    Me.TsComboSearch = New System.Windows.Forms.ToolStripComboBox()
    Me.SBarMain = New System.Windows.Forms.StatusStrip()
    Me.TsLabelTitle = New System.Windows.Forms.ToolStripStatusLabel()
    Me.TimerMain = New System.Windows.Forms.Timer(Me.components)
    Me.GroupParam = New System.Windows.Forms.GroupBox()
    Me.TextLink = New System.Windows.Forms.TextBox()
    Me.LabelLink = New System.Windows.Forms.Label()
    Me.TextPW = New System.Windows.Forms.TextBox()
    Me.LabelVenueName = New System.Windows.Forms.Label()
    Me.TextTicketNumber = New System.Windows.Forms.TextBox()
    Me.LabelPW = New System.Windows.Forms.Label()
    Me.LabelTicketNumber = New System.Windows.Forms.Label()
    Me.TextVenueName = New System.Windows.Forms.TextBox()
    Me.SplitContainerMain = New System.Windows.Forms.SplitContainer()
    Me.ButtonStop = New System.Windows.Forms.Button()
    Me.LabelProg = New System.Windows.Forms.Label()
    Me.PBar = New System.Windows.Forms.ProgressBar()
    Me.DtPickerStart = New System.Windows.Forms.DateTimePicker()
    Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
    Me.ImageListLamp = New System.Windows.Forms.ImageList(Me.components)
    Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
    Me.WebAds = New Microsoft.Web.WebView2.WinForms.WebView2()
    Me.SplitContainerBrowser = New System.Windows.Forms.SplitContainer()
    Me.ButtonHelp = New System.Windows.Forms.Button()
    Me.CheckTimer = New System.Windows.Forms.CheckBox()
    Me.ButtonStart = New System.Windows.Forms.Button()
    Me.ButtonClose = New System.Windows.Forms.Button()
    Me.TsLabelBusy = New System.Windows.Forms.ToolStripStatusLabel()
    Me.TsButtonBack = New System.Windows.Forms.ToolStripButton()
    Me.TsButtonForward = New System.Windows.Forms.ToolStripButton()
    Me.TsButtonRefresh = New System.Windows.Forms.ToolStripButton()
    Me.TsButtonStop = New System.Windows.Forms.ToolStripButton()
    Me.TsButtonHome = New System.Windows.Forms.ToolStripButton()
    Me.TsButtonAutoComp = New System.Windows.Forms.ToolStripButton()
    CType(Me.WebMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TBarMain.SuspendLayout()
    Me.SBarMain.SuspendLayout()
    Me.GroupParam.SuspendLayout()
    CType(Me.SplitContainerMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainerMain.Panel1.SuspendLayout()
    Me.SplitContainerMain.Panel2.SuspendLayout()
    Me.SplitContainerMain.SuspendLayout()
    CType(Me.WebAds, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.SplitContainerBrowser, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainerBrowser.Panel1.SuspendLayout()
    Me.SplitContainerBrowser.Panel2.SuspendLayout()
    Me.SplitContainerBrowser.SuspendLayout()
    Me.SuspendLayout()
    '
    'WebMain
    '
    Me.WebMain.CreationProperties = Nothing
    Me.WebMain.DefaultBackgroundColor = System.Drawing.Color.White
    Me.WebMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.WebMain.Location = New System.Drawing.Point(0, 0)
    Me.WebMain.Name = "WebMain"
    Me.WebMain.Size = New System.Drawing.Size(796, 321)
    Me.WebMain.TabIndex = 0
    Me.WebMain.TabStop = False
    Me.WebMain.ZoomFactor = 1.0R
    '
    'TBarMain
    '
    Me.TBarMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsButtonBack, Me.TsButtonForward, Me.TsButtonRefresh, Me.TsButtonStop, Me.TsButtonHome, Me.TsButtonAutoComp, Me.ToolStripSeparator1, Me.TsComboUrl, Me.TsComboSearch})
    Me.TBarMain.Location = New System.Drawing.Point(0, 0)
    Me.TBarMain.Name = "TBarMain"
    Me.TBarMain.Size = New System.Drawing.Size(800, 26)
    Me.TBarMain.TabIndex = 1
    Me.TBarMain.Text = "ToolStrip1"
    Me.TBarMain.Visible = False
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 26)
    '
    'TsComboUrl
    '
    Me.TsComboUrl.Name = "TsComboUrl"
    Me.TsComboUrl.Size = New System.Drawing.Size(121, 26)
    '
    'TsComboSearch
    '
    Me.TsComboSearch.Name = "TsComboSearch"
    Me.TsComboSearch.Size = New System.Drawing.Size(121, 26)
    '
    'SBarMain
    '
    Me.SBarMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsLabelBusy, Me.TsLabelTitle})
    Me.SBarMain.Location = New System.Drawing.Point(0, 840)
    Me.SBarMain.Name = "SBarMain"
    Me.SBarMain.Size = New System.Drawing.Size(800, 23)
    Me.SBarMain.TabIndex = 0
    Me.SBarMain.Text = "StatusStrip1"
    '
    'TsLabelTitle
    '
    Me.TsLabelTitle.Name = "TsLabelTitle"
    Me.TsLabelTitle.Size = New System.Drawing.Size(767, 18)
    Me.TsLabelTitle.Spring = True
    '
    'TimerMain
    '
    Me.TimerMain.Enabled = True
    Me.TimerMain.Interval = 1000
    '
    'GroupParam
    '
    Me.GroupParam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupParam.Controls.Add(Me.TextLink)
    Me.GroupParam.Controls.Add(Me.LabelLink)
    Me.GroupParam.Controls.Add(Me.TextPW)
    Me.GroupParam.Controls.Add(Me.LabelVenueName)
    Me.GroupParam.Controls.Add(Me.TextTicketNumber)
    Me.GroupParam.Controls.Add(Me.LabelPW)
    Me.GroupParam.Controls.Add(Me.LabelTicketNumber)
    Me.GroupParam.Controls.Add(Me.TextVenueName)
    Me.GroupParam.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.GroupParam.Location = New System.Drawing.Point(258, 10)
    Me.GroupParam.Name = "GroupParam"
    Me.GroupParam.Size = New System.Drawing.Size(362, 134)
    Me.GroupParam.TabIndex = 4
    Me.GroupParam.TabStop = False
    Me.GroupParam.Text = "設定項目"
    '
    'TextLink
    '
    Me.TextLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextLink.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.TextLink.Location = New System.Drawing.Point(183, 16)
    Me.TextLink.MaxLength = 1000
    Me.TextLink.Name = "TextLink"
    Me.TextLink.Size = New System.Drawing.Size(173, 23)
    Me.TextLink.TabIndex = 1
    '
    'LabelLink
    '
    Me.LabelLink.AutoSize = True
    Me.LabelLink.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.LabelLink.Location = New System.Drawing.Point(22, 19)
    Me.LabelLink.Name = "LabelLink"
    Me.LabelLink.Size = New System.Drawing.Size(75, 16)
    Me.LabelLink.TabIndex = 0
    Me.LabelLink.Text = "リンクURL"
    Me.ToolTipMain.SetToolTip(Me.LabelLink, "リンクＵＲＬを入力して下さい。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "リンクＵＲＬは各自治体のＨＰ上でブラウザの右クリッ" &
          "クメニューから、「リンクをコピー」コマンドでコピーしたＵＲＬをペーストして下さい。")
    '
    'TextPW
    '
    Me.TextPW.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextPW.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.TextPW.Location = New System.Drawing.Point(183, 74)
    Me.TextPW.MaxLength = 8
    Me.TextPW.Name = "TextPW"
    Me.TextPW.Size = New System.Drawing.Size(173, 23)
    Me.TextPW.TabIndex = 5
    '
    'LabelVenueName
    '
    Me.LabelVenueName.AutoSize = True
    Me.LabelVenueName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.LabelVenueName.Location = New System.Drawing.Point(22, 106)
    Me.LabelVenueName.Name = "LabelVenueName"
    Me.LabelVenueName.Size = New System.Drawing.Size(139, 16)
    Me.LabelVenueName.TabIndex = 6
    Me.LabelVenueName.Text = "接種会場名(漢字)"
    Me.ToolTipMain.SetToolTip(Me.LabelVenueName, "接種会場を検索する際の文字列です。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "このアプリは検索結果の筆頭の会場を選択するの" &
          "で、検索結果が1件になる様に入力するのが望ましいです。")
    '
    'TextTicketNumber
    '
    Me.TextTicketNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextTicketNumber.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.TextTicketNumber.Location = New System.Drawing.Point(183, 45)
    Me.TextTicketNumber.MaxLength = 10
    Me.TextTicketNumber.Name = "TextTicketNumber"
    Me.TextTicketNumber.Size = New System.Drawing.Size(173, 23)
    Me.TextTicketNumber.TabIndex = 3
    '
    'LabelPW
    '
    Me.LabelPW.AutoSize = True
    Me.LabelPW.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.LabelPW.Location = New System.Drawing.Point(22, 77)
    Me.LabelPW.Name = "LabelPW"
    Me.LabelPW.Size = New System.Drawing.Size(155, 16)
    Me.LabelPW.TabIndex = 4
    Me.LabelPW.Text = "パスワード(生年月日)"
    Me.ToolTipMain.SetToolTip(Me.LabelPW, "パスワードは生年月日で、フォーマットは""yyyymmdd""方式です。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "例えば、1248年12月25日生まれなら、""" &
          "12481225""と入力して下さい。")
    '
    'LabelTicketNumber
    '
    Me.LabelTicketNumber.AutoSize = True
    Me.LabelTicketNumber.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.LabelTicketNumber.Location = New System.Drawing.Point(22, 48)
    Me.LabelTicketNumber.Name = "LabelTicketNumber"
    Me.LabelTicketNumber.Size = New System.Drawing.Size(93, 16)
    Me.LabelTicketNumber.TabIndex = 2
    Me.LabelTicketNumber.Text = "接種券番号"
    Me.ToolTipMain.SetToolTip(Me.LabelTicketNumber, "自治体から郵送されてきた接種券(クーポン)に記載の接種券番号を""間違えずに""入力して下さい。")
    '
    'TextVenueName
    '
    Me.TextVenueName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextVenueName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.TextVenueName.Location = New System.Drawing.Point(183, 103)
    Me.TextVenueName.Name = "TextVenueName"
    Me.TextVenueName.Size = New System.Drawing.Size(173, 23)
    Me.TextVenueName.TabIndex = 7
    '
    'SplitContainerMain
    '
    Me.SplitContainerMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.SplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SplitContainerMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
    Me.SplitContainerMain.Location = New System.Drawing.Point(0, 0)
    Me.SplitContainerMain.Name = "SplitContainerMain"
    Me.SplitContainerMain.Orientation = System.Windows.Forms.Orientation.Horizontal
    '
    'SplitContainerMain.Panel1
    '
    Me.SplitContainerMain.Panel1.Controls.Add(Me.ButtonHelp)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.ButtonStop)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.LabelProg)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.PBar)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.DtPickerStart)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.CheckTimer)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.ButtonStart)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.GroupParam)
    Me.SplitContainerMain.Panel1.Controls.Add(Me.ButtonClose)
    '
    'SplitContainerMain.Panel2
    '
    Me.SplitContainerMain.Panel2.Controls.Add(Me.SplitContainerBrowser)
    Me.SplitContainerMain.Size = New System.Drawing.Size(800, 840)
    Me.SplitContainerMain.SplitterDistance = 204
    Me.SplitContainerMain.SplitterWidth = 3
    Me.SplitContainerMain.TabIndex = 1
    Me.SplitContainerMain.TabStop = False
    '
    'ButtonStop
    '
    Me.ButtonStop.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.ButtonStop.Location = New System.Drawing.Point(134, 113)
    Me.ButtonStop.Name = "ButtonStop"
    Me.ButtonStop.Size = New System.Drawing.Size(118, 31)
    Me.ButtonStop.TabIndex = 3
    Me.ButtonStop.Text = "今すぐ中断"
    Me.ToolTipMain.SetToolTip(Me.ButtonStop, "すぐに中断します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "以降、手動で操作することも出来ます。")
    Me.ButtonStop.UseVisualStyleBackColor = True
    '
    'LabelProg
    '
    Me.LabelProg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.LabelProg.BackColor = System.Drawing.SystemColors.ControlDarkDark
    Me.LabelProg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.LabelProg.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.LabelProg.ForeColor = System.Drawing.SystemColors.ButtonHighlight
    Me.LabelProg.Location = New System.Drawing.Point(3, 171)
    Me.LabelProg.Name = "LabelProg"
    Me.LabelProg.Size = New System.Drawing.Size(790, 28)
    Me.LabelProg.TabIndex = 8
    Me.LabelProg.Text = "待機中..."
    Me.LabelProg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'PBar
    '
    Me.PBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PBar.Location = New System.Drawing.Point(3, 150)
    Me.PBar.Name = "PBar"
    Me.PBar.Size = New System.Drawing.Size(790, 18)
    Me.PBar.TabIndex = 7
    '
    'DtPickerStart
    '
    Me.DtPickerStart.DropDownAlign = System.Windows.Forms.LeftRightAlignment.Right
    Me.DtPickerStart.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.DtPickerStart.Format = System.Windows.Forms.DateTimePickerFormat.Time
    Me.DtPickerStart.Location = New System.Drawing.Point(10, 116)
    Me.DtPickerStart.Name = "DtPickerStart"
    Me.DtPickerStart.ShowUpDown = True
    Me.DtPickerStart.Size = New System.Drawing.Size(118, 28)
    Me.DtPickerStart.TabIndex = 1
    Me.DtPickerStart.Value = New Date(2021, 6, 10, 9, 0, 0, 0)
    '
    'ToolTipMain
    '
    Me.ToolTipMain.AutoPopDelay = 5000
    Me.ToolTipMain.InitialDelay = 100
    Me.ToolTipMain.IsBalloon = True
    Me.ToolTipMain.ReshowDelay = 100
    Me.ToolTipMain.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
    '
    'ImageListLamp
    '
    Me.ImageListLamp.ImageStream = CType(resources.GetObject("ImageListLamp.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageListLamp.TransparentColor = System.Drawing.Color.Transparent
    Me.ImageListLamp.Images.SetKeyName(0, "LAMP_OFF")
    Me.ImageListLamp.Images.SetKeyName(1, "LAMP_ON")
    '
    'TimerStart
    '
    Me.TimerStart.Interval = 10
    '
    'WebAds
    '
    Me.WebAds.CreationProperties = Nothing
    Me.WebAds.DefaultBackgroundColor = System.Drawing.Color.White
    Me.WebAds.Dock = System.Windows.Forms.DockStyle.Fill
    Me.WebAds.Location = New System.Drawing.Point(0, 0)
    Me.WebAds.Name = "WebAds"
    Me.WebAds.Size = New System.Drawing.Size(796, 307)
    Me.WebAds.TabIndex = 0
    Me.WebAds.TabStop = False
    Me.WebAds.ZoomFactor = 1.0R
    '
    'SplitContainerBrowser
    '
    Me.SplitContainerBrowser.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SplitContainerBrowser.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
    Me.SplitContainerBrowser.IsSplitterFixed = True
    Me.SplitContainerBrowser.Location = New System.Drawing.Point(0, 0)
    Me.SplitContainerBrowser.Name = "SplitContainerBrowser"
    Me.SplitContainerBrowser.Orientation = System.Windows.Forms.Orientation.Horizontal
    '
    'SplitContainerBrowser.Panel1
    '
    Me.SplitContainerBrowser.Panel1.Controls.Add(Me.WebMain)
    '
    'SplitContainerBrowser.Panel2
    '
    Me.SplitContainerBrowser.Panel2.Controls.Add(Me.WebAds)
    Me.SplitContainerBrowser.Size = New System.Drawing.Size(796, 629)
    Me.SplitContainerBrowser.SplitterDistance = 321
    Me.SplitContainerBrowser.SplitterWidth = 1
    Me.SplitContainerBrowser.TabIndex = 2
    Me.SplitContainerBrowser.TabStop = False
    '
    'ButtonHelp
    '
    Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonHelp.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
    Me.ButtonHelp.Location = New System.Drawing.Point(627, 10)
    Me.ButtonHelp.Name = "ButtonHelp"
    Me.ButtonHelp.Size = New System.Drawing.Size(78, 134)
    Me.ButtonHelp.TabIndex = 5
    Me.ButtonHelp.Text = "ヘルプ"
    Me.ButtonHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.ToolTipMain.SetToolTip(Me.ButtonHelp, "説明書を表示します。")
    Me.ButtonHelp.UseVisualStyleBackColor = True
    '
    'CheckTimer
    '
    Me.CheckTimer.Appearance = System.Windows.Forms.Appearance.Button
    Me.CheckTimer.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.CheckTimer.Image = CType(resources.GetObject("CheckTimer.Image"), System.Drawing.Image)
    Me.CheckTimer.Location = New System.Drawing.Point(10, 10)
    Me.CheckTimer.Name = "CheckTimer"
    Me.CheckTimer.Size = New System.Drawing.Size(118, 97)
    Me.CheckTimer.TabIndex = 0
    Me.CheckTimer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.ToolTipMain.SetToolTip(Me.CheckTimer, "押した状態にすることで、設定した時間になると同時に処理を開始します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "時刻はすぐ下のコントロールで設定して" &
          "下さい。")
    Me.CheckTimer.UseVisualStyleBackColor = True
    '
    'ButtonStart
    '
    Me.ButtonStart.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.ButtonStart.Image = CType(resources.GetObject("ButtonStart.Image"), System.Drawing.Image)
    Me.ButtonStart.Location = New System.Drawing.Point(134, 10)
    Me.ButtonStart.Name = "ButtonStart"
    Me.ButtonStart.Size = New System.Drawing.Size(118, 97)
    Me.ButtonStart.TabIndex = 2
    Me.ButtonStart.Text = "今すぐ開始"
    Me.ButtonStart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.ToolTipMain.SetToolTip(Me.ButtonStart, "タイマーに係わらずに、今すぐ処理を開始します。")
    Me.ButtonStart.UseVisualStyleBackColor = True
    '
    'ButtonClose
    '
    Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonClose.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
    Me.ButtonClose.Image = CType(resources.GetObject("ButtonClose.Image"), System.Drawing.Image)
    Me.ButtonClose.Location = New System.Drawing.Point(711, 10)
    Me.ButtonClose.Name = "ButtonClose"
    Me.ButtonClose.Size = New System.Drawing.Size(78, 134)
    Me.ButtonClose.TabIndex = 6
    Me.ButtonClose.Text = "終了"
    Me.ButtonClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.ToolTipMain.SetToolTip(Me.ButtonClose, "アプリを終了します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "アプリの動作が可笑しくなった場合などは一旦終了して、再起動してみて下さい。")
    Me.ButtonClose.UseVisualStyleBackColor = True
    '
    'TsLabelBusy
    '
    Me.TsLabelBusy.AutoSize = False
    Me.TsLabelBusy.Image = CType(resources.GetObject("TsLabelBusy.Image"), System.Drawing.Image)
    Me.TsLabelBusy.Name = "TsLabelBusy"
    Me.TsLabelBusy.Size = New System.Drawing.Size(18, 18)
    '
    'TsButtonBack
    '
    Me.TsButtonBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonBack.Image = CType(resources.GetObject("TsButtonBack.Image"), System.Drawing.Image)
    Me.TsButtonBack.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonBack.Name = "TsButtonBack"
    Me.TsButtonBack.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonBack.Text = "ToolStripButton1"
    '
    'TsButtonForward
    '
    Me.TsButtonForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonForward.Image = CType(resources.GetObject("TsButtonForward.Image"), System.Drawing.Image)
    Me.TsButtonForward.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonForward.Name = "TsButtonForward"
    Me.TsButtonForward.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonForward.Text = "ToolStripButton2"
    '
    'TsButtonRefresh
    '
    Me.TsButtonRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonRefresh.Image = CType(resources.GetObject("TsButtonRefresh.Image"), System.Drawing.Image)
    Me.TsButtonRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonRefresh.Name = "TsButtonRefresh"
    Me.TsButtonRefresh.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonRefresh.Text = "ToolStripButton3"
    '
    'TsButtonStop
    '
    Me.TsButtonStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonStop.Image = CType(resources.GetObject("TsButtonStop.Image"), System.Drawing.Image)
    Me.TsButtonStop.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonStop.Name = "TsButtonStop"
    Me.TsButtonStop.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonStop.Text = "ToolStripButton4"
    '
    'TsButtonHome
    '
    Me.TsButtonHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonHome.Image = CType(resources.GetObject("TsButtonHome.Image"), System.Drawing.Image)
    Me.TsButtonHome.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonHome.Name = "TsButtonHome"
    Me.TsButtonHome.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonHome.Text = "ToolStripButton5"
    '
    'TsButtonAutoComp
    '
    Me.TsButtonAutoComp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.TsButtonAutoComp.Image = CType(resources.GetObject("TsButtonAutoComp.Image"), System.Drawing.Image)
    Me.TsButtonAutoComp.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.TsButtonAutoComp.Name = "TsButtonAutoComp"
    Me.TsButtonAutoComp.Size = New System.Drawing.Size(23, 23)
    Me.TsButtonAutoComp.Text = "ToolStripButton6"
    '
    'FormMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(800, 863)
    Me.Controls.Add(Me.SplitContainerMain)
    Me.Controls.Add(Me.SBarMain)
    Me.Controls.Add(Me.TBarMain)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "FormMain"
    Me.Text = "新型コロナワクチン接種予約専用サイト補助ツール 「わくわくちん」"
    CType(Me.WebMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TBarMain.ResumeLayout(False)
    Me.TBarMain.PerformLayout()
    Me.SBarMain.ResumeLayout(False)
    Me.SBarMain.PerformLayout()
    Me.GroupParam.ResumeLayout(False)
    Me.GroupParam.PerformLayout()
    Me.SplitContainerMain.Panel1.ResumeLayout(False)
    Me.SplitContainerMain.Panel2.ResumeLayout(False)
    CType(Me.SplitContainerMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainerMain.ResumeLayout(False)
    CType(Me.WebAds, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainerBrowser.Panel1.ResumeLayout(False)
    Me.SplitContainerBrowser.Panel2.ResumeLayout(False)
    CType(Me.SplitContainerBrowser, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainerBrowser.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents WebMain As Microsoft.Web.WebView2.WinForms.WebView2
  Friend WithEvents TBarMain As System.Windows.Forms.ToolStrip
  Friend WithEvents SBarMain As System.Windows.Forms.StatusStrip
  Friend WithEvents TsButtonBack As System.Windows.Forms.ToolStripButton
  Friend WithEvents TsButtonForward As System.Windows.Forms.ToolStripButton
  Friend WithEvents TsButtonRefresh As System.Windows.Forms.ToolStripButton
  Friend WithEvents TsButtonStop As System.Windows.Forms.ToolStripButton
  Friend WithEvents TsButtonHome As System.Windows.Forms.ToolStripButton
  Friend WithEvents TsButtonAutoComp As System.Windows.Forms.ToolStripButton
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents TsComboUrl As System.Windows.Forms.ToolStripComboBox
  Friend WithEvents TsComboSearch As System.Windows.Forms.ToolStripComboBox
  Friend WithEvents TimerMain As System.Windows.Forms.Timer
  Friend WithEvents TsLabelTitle As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents ButtonStart As Button
  Friend WithEvents GroupParam As GroupBox
  Friend WithEvents TextPW As TextBox
  Friend WithEvents LabelVenueName As Label
  Friend WithEvents TextTicketNumber As TextBox
  Friend WithEvents LabelPW As Label
  Friend WithEvents LabelTicketNumber As Label
  Friend WithEvents TextVenueName As TextBox
  Friend WithEvents ButtonClose As Button
  Friend WithEvents SplitContainerMain As SplitContainer
  Friend WithEvents CheckTimer As CheckBox
  Friend WithEvents DtPickerStart As DateTimePicker
  Friend WithEvents LabelLink As Label
  Friend WithEvents ToolTipMain As ToolTip
  Friend WithEvents TextLink As TextBox
  Friend WithEvents LabelProg As Label
  Friend WithEvents PBar As ProgressBar
  Friend WithEvents ButtonStop As Button
  Friend WithEvents TsLabelBusy As ToolStripStatusLabel
  Friend WithEvents ImageListLamp As ImageList
  Friend WithEvents TimerStart As Timer
  Friend WithEvents SplitContainerBrowser As SplitContainer
  Friend WithEvents WebAds As Microsoft.Web.WebView2.WinForms.WebView2
  Friend WithEvents ButtonHelp As Button
End Class
