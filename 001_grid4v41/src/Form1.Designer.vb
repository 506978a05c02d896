<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームが Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ファイルToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.開くToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.出力ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.終了ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.メッシュToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.メッシュ分割ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.メッシュ分割節点番号表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.変位拘束ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X方向変位拘束ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Y方向変位拘束ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Xy方向変位同時拘束ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.変位拘束全解除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.荷重ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X方向荷重ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Y方向荷重ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Xy方向荷重ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.荷重全解除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.節点番号要素番号ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.境界条件ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FEMファイルToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.保存ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Ver表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ライセンス認証ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.dgvBasic = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.材料数 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.dgvNodes = New System.Windows.Forms.DataGridView()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.dgvRegionConn = New System.Windows.Forms.DataGridView()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.dgvRegion = New System.Windows.Forms.DataGridView()
        Me.RegionNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Nrows = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NCols = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.dgvMaterial = New System.Windows.Forms.DataGridView()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgvBasic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.dgvNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgvRegionConn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.dgvRegion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        CType(Me.dgvMaterial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Location = New System.Drawing.Point(420, 24)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(616, 624)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルToolStripMenuItem, Me.メッシュToolStripMenuItem, Me.変位拘束ToolStripMenuItem, Me.荷重ToolStripMenuItem, Me.表示ToolStripMenuItem, Me.FEMファイルToolStripMenuItem, Me.Ver表示ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 1, 0, 1)
        Me.MenuStrip1.Size = New System.Drawing.Size(1036, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルToolStripMenuItem
        '
        Me.ファイルToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.開くToolStripMenuItem, Me.出力ToolStripMenuItem, Me.終了ToolStripMenuItem})
        Me.ファイルToolStripMenuItem.Name = "ファイルToolStripMenuItem"
        Me.ファイルToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.ファイルToolStripMenuItem.Size = New System.Drawing.Size(67, 22)
        Me.ファイルToolStripMenuItem.Text = "ファイル(F)"
        '
        '開くToolStripMenuItem
        '
        Me.開くToolStripMenuItem.Name = "開くToolStripMenuItem"
        Me.開くToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.開くToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.開くToolStripMenuItem.Text = "開く(O)"
        '
        '出力ToolStripMenuItem
        '
        Me.出力ToolStripMenuItem.Name = "出力ToolStripMenuItem"
        Me.出力ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.出力ToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.出力ToolStripMenuItem.Text = "出力(S)"
        '
        '終了ToolStripMenuItem
        '
        Me.終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        Me.終了ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.終了ToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.終了ToolStripMenuItem.Text = "終了(X)"
        '
        'メッシュToolStripMenuItem
        '
        Me.メッシュToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.メッシュ分割ToolStripMenuItem, Me.メッシュ分割節点番号表示ToolStripMenuItem})
        Me.メッシュToolStripMenuItem.Name = "メッシュToolStripMenuItem"
        Me.メッシュToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.メッシュToolStripMenuItem.Size = New System.Drawing.Size(72, 22)
        Me.メッシュToolStripMenuItem.Text = "メッシュ(M)"
        '
        'メッシュ分割ToolStripMenuItem
        '
        Me.メッシュ分割ToolStripMenuItem.Name = "メッシュ分割ToolStripMenuItem"
        Me.メッシュ分割ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.メッシュ分割ToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.メッシュ分割ToolStripMenuItem.Text = "メッシュ分割(M)"
        '
        'メッシュ分割節点番号表示ToolStripMenuItem
        '
        Me.メッシュ分割節点番号表示ToolStripMenuItem.Name = "メッシュ分割節点番号表示ToolStripMenuItem"
        Me.メッシュ分割節点番号表示ToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.メッシュ分割節点番号表示ToolStripMenuItem.Text = "メッシュ分割（節点，要素番号表示）"
        '
        '変位拘束ToolStripMenuItem
        '
        Me.変位拘束ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.X方向変位拘束ToolStripMenuItem, Me.Y方向変位拘束ToolStripMenuItem, Me.Xy方向変位同時拘束ToolStripMenuItem, Me.変位拘束全解除ToolStripMenuItem})
        Me.変位拘束ToolStripMenuItem.Name = "変位拘束ToolStripMenuItem"
        Me.変位拘束ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.変位拘束ToolStripMenuItem.Size = New System.Drawing.Size(82, 22)
        Me.変位拘束ToolStripMenuItem.Text = "変位拘束(C)"
        '
        'X方向変位拘束ToolStripMenuItem
        '
        Me.X方向変位拘束ToolStripMenuItem.Name = "X方向変位拘束ToolStripMenuItem"
        Me.X方向変位拘束ToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.X方向変位拘束ToolStripMenuItem.Text = "x方向変位拘束"
        '
        'Y方向変位拘束ToolStripMenuItem
        '
        Me.Y方向変位拘束ToolStripMenuItem.Name = "Y方向変位拘束ToolStripMenuItem"
        Me.Y方向変位拘束ToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.Y方向変位拘束ToolStripMenuItem.Text = "y方向変位拘束"
        '
        'Xy方向変位同時拘束ToolStripMenuItem
        '
        Me.Xy方向変位同時拘束ToolStripMenuItem.Name = "Xy方向変位同時拘束ToolStripMenuItem"
        Me.Xy方向変位同時拘束ToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.Xy方向変位同時拘束ToolStripMenuItem.Text = "xy方向変位同時拘束"
        '
        '変位拘束全解除ToolStripMenuItem
        '
        Me.変位拘束全解除ToolStripMenuItem.Name = "変位拘束全解除ToolStripMenuItem"
        Me.変位拘束全解除ToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.変位拘束全解除ToolStripMenuItem.Text = "変位拘束全解除"
        '
        '荷重ToolStripMenuItem
        '
        Me.荷重ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.X方向荷重ToolStripMenuItem, Me.Y方向荷重ToolStripMenuItem, Me.Xy方向荷重ToolStripMenuItem, Me.荷重全解除ToolStripMenuItem})
        Me.荷重ToolStripMenuItem.Name = "荷重ToolStripMenuItem"
        Me.荷重ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.荷重ToolStripMenuItem.Size = New System.Drawing.Size(57, 22)
        Me.荷重ToolStripMenuItem.Text = "荷重(L)"
        '
        'X方向荷重ToolStripMenuItem
        '
        Me.X方向荷重ToolStripMenuItem.Name = "X方向荷重ToolStripMenuItem"
        Me.X方向荷重ToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.X方向荷重ToolStripMenuItem.Text = "x方向荷重"
        '
        'Y方向荷重ToolStripMenuItem
        '
        Me.Y方向荷重ToolStripMenuItem.Name = "Y方向荷重ToolStripMenuItem"
        Me.Y方向荷重ToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.Y方向荷重ToolStripMenuItem.Text = "y方向荷重"
        '
        'Xy方向荷重ToolStripMenuItem
        '
        Me.Xy方向荷重ToolStripMenuItem.Name = "Xy方向荷重ToolStripMenuItem"
        Me.Xy方向荷重ToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.Xy方向荷重ToolStripMenuItem.Text = "xy方向荷重"
        '
        '荷重全解除ToolStripMenuItem
        '
        Me.荷重全解除ToolStripMenuItem.Name = "荷重全解除ToolStripMenuItem"
        Me.荷重全解除ToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.荷重全解除ToolStripMenuItem.Text = "荷重全解除"
        '
        '表示ToolStripMenuItem
        '
        Me.表示ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.節点番号要素番号ToolStripMenuItem, Me.境界条件ToolStripMenuItem})
        Me.表示ToolStripMenuItem.Name = "表示ToolStripMenuItem"
        Me.表示ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.表示ToolStripMenuItem.Size = New System.Drawing.Size(59, 22)
        Me.表示ToolStripMenuItem.Text = "表示(D)"
        '
        '節点番号要素番号ToolStripMenuItem
        '
        Me.節点番号要素番号ToolStripMenuItem.Name = "節点番号要素番号ToolStripMenuItem"
        Me.節点番号要素番号ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.節点番号要素番号ToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
        Me.節点番号要素番号ToolStripMenuItem.Text = "節点番号・要素番号(N)"
        '
        '境界条件ToolStripMenuItem
        '
        Me.境界条件ToolStripMenuItem.Name = "境界条件ToolStripMenuItem"
        Me.境界条件ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.境界条件ToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
        Me.境界条件ToolStripMenuItem.Text = "境界条件(B)"
        '
        'FEMファイルToolStripMenuItem
        '
        Me.FEMファイルToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.保存ToolStripMenuItem})
        Me.FEMファイルToolStripMenuItem.Name = "FEMファイルToolStripMenuItem"
        Me.FEMファイルToolStripMenuItem.Size = New System.Drawing.Size(42, 22)
        Me.FEMファイルToolStripMenuItem.Text = "FEM"
        '
        '保存ToolStripMenuItem
        '
        Me.保存ToolStripMenuItem.Name = "保存ToolStripMenuItem"
        Me.保存ToolStripMenuItem.Size = New System.Drawing.Size(98, 22)
        Me.保存ToolStripMenuItem.Text = "実行"
        '
        'Ver表示ToolStripMenuItem
        '
        Me.Ver表示ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionToolStripMenuItem, Me.ライセンス認証ToolStripMenuItem})
        Me.Ver表示ToolStripMenuItem.Name = "Ver表示ToolStripMenuItem"
        Me.Ver表示ToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.Ver表示ToolStripMenuItem.Size = New System.Drawing.Size(76, 22)
        Me.Ver表示ToolStripMenuItem.Text = "Ver表示(O)"
        '
        'VersionToolStripMenuItem
        '
        Me.VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        Me.VersionToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.VersionToolStripMenuItem.Text = "Version"
        '
        'ライセンス認証ToolStripMenuItem
        '
        Me.ライセンス認証ToolStripMenuItem.Name = "ライセンス認証ToolStripMenuItem"
        Me.ライセンス認証ToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ライセンス認証ToolStripMenuItem.Text = "ライセンス認証"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(12, 112)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(403, 317)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.dgvBasic)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(395, 289)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "基本データ"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'dgvBasic
        '
        Me.dgvBasic.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBasic.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.材料数})
        Me.dgvBasic.Location = New System.Drawing.Point(6, 0)
        Me.dgvBasic.Name = "dgvBasic"
        Me.dgvBasic.Size = New System.Drawing.Size(258, 107)
        Me.dgvBasic.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.HeaderText = "領域数"
        Me.Column1.Name = "Column1"
        Me.Column1.Width = 70
        '
        'Column2
        '
        Me.Column2.HeaderText = "節点数"
        Me.Column2.Name = "Column2"
        Me.Column2.Width = 70
        '
        '材料数
        '
        Me.材料数.HeaderText = "材料数"
        Me.材料数.Name = "材料数"
        Me.材料数.Width = 70
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.dgvNodes)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(395, 289)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "節点データ"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'dgvNodes
        '
        Me.dgvNodes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNodes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column3, Me.Column4, Me.Column5})
        Me.dgvNodes.Location = New System.Drawing.Point(6, 6)
        Me.dgvNodes.Name = "dgvNodes"
        Me.dgvNodes.Size = New System.Drawing.Size(260, 261)
        Me.dgvNodes.TabIndex = 0
        '
        'Column3
        '
        Me.Column3.HeaderText = "節点番号"
        Me.Column3.Name = "Column3"
        Me.Column3.Width = 80
        '
        'Column4
        '
        Me.Column4.HeaderText = "x座標"
        Me.Column4.Name = "Column4"
        Me.Column4.Width = 70
        '
        'Column5
        '
        Me.Column5.HeaderText = "y座標"
        Me.Column5.Name = "Column5"
        Me.Column5.Width = 70
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.dgvRegionConn)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(395, 289)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "領域接続データ"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'dgvRegionConn
        '
        Me.dgvRegionConn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRegionConn.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column10, Me.Column11, Me.Column12, Me.Column13, Me.Column14})
        Me.dgvRegionConn.Location = New System.Drawing.Point(6, 3)
        Me.dgvRegionConn.Name = "dgvRegionConn"
        Me.dgvRegionConn.Size = New System.Drawing.Size(362, 239)
        Me.dgvRegionConn.TabIndex = 0
        '
        'Column10
        '
        Me.Column10.HeaderText = "領域番号"
        Me.Column10.Name = "Column10"
        Me.Column10.Width = 60
        '
        'Column11
        '
        Me.Column11.HeaderText = "辺1"
        Me.Column11.Name = "Column11"
        Me.Column11.Width = 60
        '
        'Column12
        '
        Me.Column12.HeaderText = "辺2"
        Me.Column12.Name = "Column12"
        Me.Column12.Width = 60
        '
        'Column13
        '
        Me.Column13.HeaderText = "辺3"
        Me.Column13.Name = "Column13"
        Me.Column13.Width = 60
        '
        'Column14
        '
        Me.Column14.HeaderText = "辺4"
        Me.Column14.Name = "Column14"
        Me.Column14.Width = 60
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.dgvRegion)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(395, 289)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "領域分割データ"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'dgvRegion
        '
        Me.dgvRegion.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRegion.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RegionNo, Me.Column16, Me.Nrows, Me.NCols, Me.Column19, Me.Column20, Me.Column21, Me.Column22, Me.Column23, Me.Column24, Me.Column25, Me.Column26})
        Me.dgvRegion.Location = New System.Drawing.Point(6, 6)
        Me.dgvRegion.Name = "dgvRegion"
        Me.dgvRegion.Size = New System.Drawing.Size(366, 261)
        Me.dgvRegion.TabIndex = 0
        '
        'RegionNo
        '
        Me.RegionNo.HeaderText = "領域番号"
        Me.RegionNo.Name = "RegionNo"
        Me.RegionNo.Width = 60
        '
        'Column16
        '
        Me.Column16.HeaderText = "材料番号"
        Me.Column16.Name = "Column16"
        Me.Column16.Width = 60
        '
        'Nrows
        '
        Me.Nrows.HeaderText = "行分割数"
        Me.Nrows.Name = "Nrows"
        Me.Nrows.Width = 60
        '
        'NCols
        '
        Me.NCols.HeaderText = "列分割数"
        Me.NCols.Name = "NCols"
        Me.NCols.Width = 60
        '
        'Column19
        '
        Me.Column19.HeaderText = "節点1"
        Me.Column19.Name = "Column19"
        Me.Column19.Width = 50
        '
        'Column20
        '
        Me.Column20.HeaderText = "節点2"
        Me.Column20.Name = "Column20"
        Me.Column20.Width = 50
        '
        'Column21
        '
        Me.Column21.HeaderText = "節点3"
        Me.Column21.Name = "Column21"
        Me.Column21.Width = 50
        '
        'Column22
        '
        Me.Column22.HeaderText = "節点4"
        Me.Column22.Name = "Column22"
        Me.Column22.Width = 50
        '
        'Column23
        '
        Me.Column23.HeaderText = "節点5"
        Me.Column23.Name = "Column23"
        Me.Column23.Width = 50
        '
        'Column24
        '
        Me.Column24.HeaderText = "節点6"
        Me.Column24.Name = "Column24"
        Me.Column24.Width = 50
        '
        'Column25
        '
        Me.Column25.HeaderText = "節点7"
        Me.Column25.Name = "Column25"
        Me.Column25.Width = 50
        '
        'Column26
        '
        Me.Column26.HeaderText = "節点8"
        Me.Column26.Name = "Column26"
        Me.Column26.Width = 50
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.dgvMaterial)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(395, 289)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "材料データ"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'dgvMaterial
        '
        Me.dgvMaterial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMaterial.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column6, Me.Column7, Me.Column8, Me.Column9})
        Me.dgvMaterial.Location = New System.Drawing.Point(6, 0)
        Me.dgvMaterial.Name = "dgvMaterial"
        Me.dgvMaterial.Size = New System.Drawing.Size(319, 216)
        Me.dgvMaterial.TabIndex = 0
        '
        'Column6
        '
        Me.Column6.HeaderText = "材料番号"
        Me.Column6.Name = "Column6"
        Me.Column6.Width = 60
        '
        'Column7
        '
        Me.Column7.HeaderText = "縦弾性係数"
        Me.Column7.Name = "Column7"
        Me.Column7.Width = 60
        '
        'Column8
        '
        Me.Column8.HeaderText = "ポアソン比"
        Me.Column8.Name = "Column8"
        Me.Column8.Width = 60
        '
        'Column9
        '
        Me.Column9.HeaderText = "板厚"
        Me.Column9.Name = "Column9"
        Me.Column9.Width = 60
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 626)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1036, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(119, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1036, 648)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Grid4v41"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.dgvBasic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.dgvNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.dgvRegionConn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        CType(Me.dgvRegion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        CType(Me.dgvMaterial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ファイルToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 変位拘束ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents X方向変位拘束ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Y方向変位拘束ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Xy方向変位同時拘束ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 荷重ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents X方向荷重ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Y方向荷重ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Xy方向荷重ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 開くToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 終了ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents メッシュToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents メッシュ分割ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 変位拘束全解除ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 荷重全解除ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 表示ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 節点番号要素番号ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 境界条件ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 出力ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Ver表示ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents dgvBasic As DataGridView
    Friend WithEvents dgvNodes As DataGridView
    Friend WithEvents dgvRegionConn As DataGridView
    Friend WithEvents dgvRegion As DataGridView
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents dgvMaterial As DataGridView
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column4 As DataGridViewTextBoxColumn
    Friend WithEvents Column5 As DataGridViewTextBoxColumn
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents 材料数 As DataGridViewTextBoxColumn
    Friend WithEvents FEMファイルToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 保存ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Column6 As DataGridViewTextBoxColumn
    Friend WithEvents Column7 As DataGridViewTextBoxColumn
    Friend WithEvents Column8 As DataGridViewTextBoxColumn
    Friend WithEvents Column9 As DataGridViewTextBoxColumn
    Friend WithEvents Column10 As DataGridViewTextBoxColumn
    Friend WithEvents Column11 As DataGridViewTextBoxColumn
    Friend WithEvents Column12 As DataGridViewTextBoxColumn
    Friend WithEvents Column13 As DataGridViewTextBoxColumn
    Friend WithEvents Column14 As DataGridViewTextBoxColumn
    Friend WithEvents RegionNo As DataGridViewTextBoxColumn
    Friend WithEvents Column16 As DataGridViewTextBoxColumn
    Friend WithEvents Nrows As DataGridViewTextBoxColumn
    Friend WithEvents NCols As DataGridViewTextBoxColumn
    Friend WithEvents Column19 As DataGridViewTextBoxColumn
    Friend WithEvents Column20 As DataGridViewTextBoxColumn
    Friend WithEvents Column21 As DataGridViewTextBoxColumn
    Friend WithEvents Column22 As DataGridViewTextBoxColumn
    Friend WithEvents Column23 As DataGridViewTextBoxColumn
    Friend WithEvents Column24 As DataGridViewTextBoxColumn
    Friend WithEvents Column25 As DataGridViewTextBoxColumn
    Friend WithEvents Column26 As DataGridViewTextBoxColumn
    Friend WithEvents メッシュ分割節点番号表示ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents VersionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ライセンス認証ToolStripMenuItem As ToolStripMenuItem
End Class
