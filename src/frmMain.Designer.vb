<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.spltMain = New System.Windows.Forms.SplitContainer()
        Me.picHelp = New System.Windows.Forms.PictureBox()
        Me.lnkVer = New System.Windows.Forms.LinkLabel()
        Me.btnExit = New System.Windows.Forms.PictureBox()
        Me.btnNextStage = New System.Windows.Forms.PictureBox()
        Me.pnlOption = New System.Windows.Forms.Panel()
        Me.btnNext = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboBGM = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboMission = New System.Windows.Forms.ComboBox()
        Me.chkSE = New System.Windows.Forms.CheckBox()
        Me.picOptionTitle = New System.Windows.Forms.PictureBox()
        Me.pnlHowto = New System.Windows.Forms.Panel()
        Me.btnStart = New System.Windows.Forms.PictureBox()
        Me.picHowTo = New System.Windows.Forms.PictureBox()
        Me.picHowToTitle = New System.Windows.Forms.PictureBox()
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.tmrGame = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEndRoll = New System.Windows.Forms.Timer(Me.components)
        Me.tltMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltMain.Panel1.SuspendLayout()
        Me.spltMain.Panel2.SuspendLayout()
        Me.spltMain.SuspendLayout()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnExit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnNextStage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOption.SuspendLayout()
        CType(Me.btnNext, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.picOptionTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHowto.SuspendLayout()
        CType(Me.btnStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHowTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHowToTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spltMain
        '
        Me.spltMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltMain.IsSplitterFixed = True
        Me.spltMain.Location = New System.Drawing.Point(0, 0)
        Me.spltMain.Margin = New System.Windows.Forms.Padding(0)
        Me.spltMain.Name = "spltMain"
        Me.spltMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltMain.Panel1
        '
        Me.spltMain.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.spltMain.Panel1.Controls.Add(Me.picHelp)
        Me.spltMain.Panel1.Controls.Add(Me.lnkVer)
        '
        'spltMain.Panel2
        '
        Me.spltMain.Panel2.Controls.Add(Me.btnExit)
        Me.spltMain.Panel2.Controls.Add(Me.btnNextStage)
        Me.spltMain.Panel2.Controls.Add(Me.pnlOption)
        Me.spltMain.Panel2.Controls.Add(Me.pnlHowto)
        Me.spltMain.Panel2.Controls.Add(Me.picMain)
        Me.spltMain.Panel2MinSize = 400
        Me.spltMain.Size = New System.Drawing.Size(640, 432)
        Me.spltMain.SplitterDistance = 31
        Me.spltMain.SplitterWidth = 1
        Me.spltMain.TabIndex = 2
        '
        'picHelp
        '
        Me.picHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Image = CType(resources.GetObject("picHelp.Image"), System.Drawing.Image)
        Me.picHelp.Location = New System.Drawing.Point(611, 5)
        Me.picHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.Size = New System.Drawing.Size(20, 20)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHelp.TabIndex = 1
        Me.picHelp.TabStop = False
        Me.tltMain.SetToolTip(Me.picHelp, "ヘルプ")
        '
        'lnkVer
        '
        Me.lnkVer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lnkVer.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkVer.Location = New System.Drawing.Point(498, 3)
        Me.lnkVer.Margin = New System.Windows.Forms.Padding(0)
        Me.lnkVer.Name = "lnkVer"
        Me.lnkVer.Size = New System.Drawing.Size(113, 26)
        Me.lnkVer.TabIndex = 0
        Me.lnkVer.TabStop = True
        Me.lnkVer.Text = "ver1.0.0"
        Me.lnkVer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tltMain.SetToolTip(Me.lnkVer, "作者Web")
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Transparent
        Me.btnExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExit.Image = CType(resources.GetObject("btnExit.Image"), System.Drawing.Image)
        Me.btnExit.Location = New System.Drawing.Point(260, 320)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(120, 30)
        Me.btnExit.TabIndex = 9
        Me.btnExit.TabStop = False
        Me.btnExit.Visible = False
        '
        'btnNextStage
        '
        Me.btnNextStage.BackColor = System.Drawing.Color.Transparent
        Me.btnNextStage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnNextStage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnNextStage.Image = CType(resources.GetObject("btnNextStage.Image"), System.Drawing.Image)
        Me.btnNextStage.Location = New System.Drawing.Point(260, 320)
        Me.btnNextStage.Name = "btnNextStage"
        Me.btnNextStage.Size = New System.Drawing.Size(120, 30)
        Me.btnNextStage.TabIndex = 8
        Me.btnNextStage.TabStop = False
        Me.btnNextStage.Visible = False
        '
        'pnlOption
        '
        Me.pnlOption.BackColor = System.Drawing.SystemColors.Control
        Me.pnlOption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOption.Controls.Add(Me.btnNext)
        Me.pnlOption.Controls.Add(Me.TableLayoutPanel1)
        Me.pnlOption.Controls.Add(Me.picOptionTitle)
        Me.pnlOption.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlOption.Location = New System.Drawing.Point(3, 3)
        Me.pnlOption.Name = "pnlOption"
        Me.pnlOption.Size = New System.Drawing.Size(320, 240)
        Me.pnlOption.TabIndex = 3
        Me.pnlOption.Visible = False
        '
        'btnNext
        '
        Me.btnNext.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.Location = New System.Drawing.Point(99, 192)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(120, 30)
        Me.btnNext.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.btnNext.TabIndex = 7
        Me.btnNext.TabStop = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cboBGM, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cboMission, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkSE, 1, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(15, 58)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(286, 100)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(1, 67)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 32)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "効果音"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboBGM
        '
        Me.cboBGM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBGM.FormattingEnabled = True
        Me.cboBGM.Location = New System.Drawing.Point(104, 36)
        Me.cboBGM.Margin = New System.Windows.Forms.Padding(2)
        Me.cboBGM.Name = "cboBGM"
        Me.cboBGM.Size = New System.Drawing.Size(179, 28)
        Me.cboBGM.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(1, 34)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 32)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "BGM"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(1, 1)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ミッション数"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboMission
        '
        Me.cboMission.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMission.FormattingEnabled = True
        Me.cboMission.Location = New System.Drawing.Point(104, 3)
        Me.cboMission.Margin = New System.Windows.Forms.Padding(2)
        Me.cboMission.Name = "cboMission"
        Me.cboMission.Size = New System.Drawing.Size(49, 28)
        Me.cboMission.TabIndex = 2
        '
        'chkSE
        '
        Me.chkSE.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkSE.AutoSize = True
        Me.chkSE.Location = New System.Drawing.Point(105, 71)
        Me.chkSE.Name = "chkSE"
        Me.chkSE.Size = New System.Drawing.Size(54, 24)
        Me.chkSE.TabIndex = 5
        Me.chkSE.Text = "オン"
        Me.chkSE.UseVisualStyleBackColor = True
        '
        'picOptionTitle
        '
        Me.picOptionTitle.Image = CType(resources.GetObject("picOptionTitle.Image"), System.Drawing.Image)
        Me.picOptionTitle.Location = New System.Drawing.Point(60, 3)
        Me.picOptionTitle.Name = "picOptionTitle"
        Me.picOptionTitle.Size = New System.Drawing.Size(200, 40)
        Me.picOptionTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picOptionTitle.TabIndex = 5
        Me.picOptionTitle.TabStop = False
        '
        'pnlHowto
        '
        Me.pnlHowto.BackColor = System.Drawing.SystemColors.Control
        Me.pnlHowto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlHowto.Controls.Add(Me.btnStart)
        Me.pnlHowto.Controls.Add(Me.picHowTo)
        Me.pnlHowto.Controls.Add(Me.picHowToTitle)
        Me.pnlHowto.Location = New System.Drawing.Point(329, 129)
        Me.pnlHowto.Name = "pnlHowto"
        Me.pnlHowto.Size = New System.Drawing.Size(320, 240)
        Me.pnlHowto.TabIndex = 4
        Me.pnlHowto.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnStart.Image = CType(resources.GetObject("btnStart.Image"), System.Drawing.Image)
        Me.btnStart.Location = New System.Drawing.Point(99, 192)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(120, 30)
        Me.btnStart.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.btnStart.TabIndex = 8
        Me.btnStart.TabStop = False
        '
        'picHowTo
        '
        Me.picHowTo.Image = CType(resources.GetObject("picHowTo.Image"), System.Drawing.Image)
        Me.picHowTo.Location = New System.Drawing.Point(9, 49)
        Me.picHowTo.Name = "picHowTo"
        Me.picHowTo.Size = New System.Drawing.Size(300, 135)
        Me.picHowTo.TabIndex = 7
        Me.picHowTo.TabStop = False
        '
        'picHowToTitle
        '
        Me.picHowToTitle.Image = CType(resources.GetObject("picHowToTitle.Image"), System.Drawing.Image)
        Me.picHowToTitle.Location = New System.Drawing.Point(60, 3)
        Me.picHowToTitle.Name = "picHowToTitle"
        Me.picHowToTitle.Size = New System.Drawing.Size(200, 40)
        Me.picHowToTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHowToTitle.TabIndex = 6
        Me.picHowToTitle.TabStop = False
        '
        'picMain
        '
        Me.picMain.BackColor = System.Drawing.Color.Black
        Me.picMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.picMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picMain.Location = New System.Drawing.Point(0, 0)
        Me.picMain.Margin = New System.Windows.Forms.Padding(0)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(640, 400)
        Me.picMain.TabIndex = 2
        Me.picMain.TabStop = False
        '
        'tmrGame
        '
        Me.tmrGame.Interval = 50
        '
        'tmrEndRoll
        '
        Me.tmrEndRoll.Interval = 50
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(640, 432)
        Me.Controls.Add(Me.spltMain)
        Me.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "艦攻出撃セヨ"
        Me.spltMain.Panel1.ResumeLayout(False)
        Me.spltMain.Panel1.PerformLayout()
        Me.spltMain.Panel2.ResumeLayout(False)
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltMain.ResumeLayout(False)
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnExit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnNextStage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOption.ResumeLayout(False)
        Me.pnlOption.PerformLayout()
        CType(Me.btnNext, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.picOptionTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHowto.ResumeLayout(False)
        Me.pnlHowto.PerformLayout()
        CType(Me.btnStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHowTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHowToTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents spltMain As System.Windows.Forms.SplitContainer
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Friend WithEvents lnkVer As System.Windows.Forms.LinkLabel
    Friend WithEvents picHelp As System.Windows.Forms.PictureBox
    Friend WithEvents tmrGame As System.Windows.Forms.Timer
    Friend WithEvents pnlOption As System.Windows.Forms.Panel
    Friend WithEvents pnlHowto As System.Windows.Forms.Panel
    Friend WithEvents picOptionTitle As System.Windows.Forms.PictureBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboMission As System.Windows.Forms.ComboBox
    Friend WithEvents cboBGM As System.Windows.Forms.ComboBox
    Friend WithEvents btnNext As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkSE As System.Windows.Forms.CheckBox
    Friend WithEvents picHowToTitle As System.Windows.Forms.PictureBox
    Friend WithEvents btnStart As System.Windows.Forms.PictureBox
    Friend WithEvents picHowTo As System.Windows.Forms.PictureBox
    Friend WithEvents btnNextStage As System.Windows.Forms.PictureBox
    Friend WithEvents btnExit As System.Windows.Forms.PictureBox
    Friend WithEvents tmrEndRoll As System.Windows.Forms.Timer
    Friend WithEvents tltMain As System.Windows.Forms.ToolTip
End Class
