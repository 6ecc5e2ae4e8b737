<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<CodeAnalysis.SuppressMessage("Style", "IDE1006:命名スタイル", Justification:="<保留中>", Scope:="type", Target:="~T:LaunchTime.FormMain")>
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ntfTrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ctxSystemMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssAbout = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmVersion = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmQuickManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssOption = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmSetting = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmAutoBoot = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsslaunchMenu = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmRegistryFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmRebuild = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSecretMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSecretMenuShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSecretMenuHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.fswRegistryItemWatcher = New System.IO.FileSystemWatcher()
        Me.lnkCopyright = New System.Windows.Forms.LinkLabel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ttpLink = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnVersion = New System.Windows.Forms.Button()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.tmrPopupChecker = New System.Windows.Forms.Timer(Me.components)
        Me.lblArchitecture = New System.Windows.Forms.Label()
        Me.tmrCloserChecker = New System.Windows.Forms.Timer(Me.components)
        Me.ctxLaunchMenu = New LaunchTime.ContextMenuStripEx()
        Me.ctxSystemMenu.SuspendLayout()
        CType(Me.fswRegistryItemWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ntfTrayIcon
        '
        Me.ntfTrayIcon.ContextMenuStrip = Me.ctxSystemMenu
        '
        'ctxSysMenu
        '
        Me.ctxSystemMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmExit, Me.tssAbout, Me.tsmVersion, Me.tsmQuickManual, Me.tssOption, Me.tsmSetting, Me.tsmAutoBoot, Me.tsslaunchMenu, Me.tsmRegistryFolder, Me.tsmRebuild, Me.tsmSecretMenu})
        Me.ctxSystemMenu.Name = "ctxSysMenu"
        Me.ctxSystemMenu.Size = New System.Drawing.Size(235, 198)
        '
        'tsmExit
        '
        Me.tsmExit.Name = "tsmExit"
        Me.tsmExit.Size = New System.Drawing.Size(234, 22)
        Me.tsmExit.Text = "終了(&X)"
        '
        'tssAbout
        '
        Me.tssAbout.Name = "tssAbout"
        Me.tssAbout.Size = New System.Drawing.Size(231, 6)
        '
        'tsmVersion
        '
        Me.tsmVersion.Name = "tsmVersion"
        Me.tsmVersion.Size = New System.Drawing.Size(234, 22)
        Me.tsmVersion.Text = "バージョン情報(&A)"
        '
        'tsmQuickManual
        '
        Me.tsmQuickManual.Name = "tsmQuickManual"
        Me.tsmQuickManual.Size = New System.Drawing.Size(234, 22)
        Me.tsmQuickManual.Text = "簡易説明書"
        Me.tsmQuickManual.ToolTipText = """QuickManual.txt""を開く"
        '
        'tssOption
        '
        Me.tssOption.Name = "tssOption"
        Me.tssOption.Size = New System.Drawing.Size(231, 6)
        '
        'tsmSetting
        '
        Me.tsmSetting.Name = "tsmSetting"
        Me.tsmSetting.Size = New System.Drawing.Size(234, 22)
        Me.tsmSetting.Text = "設定(&O)..."
        '
        'tsmAutoBoot
        '
        Me.tsmAutoBoot.Name = "tsmAutoBoot"
        Me.tsmAutoBoot.Size = New System.Drawing.Size(234, 22)
        Me.tsmAutoBoot.Text = "自動起動(&B)..."
        Me.tsmAutoBoot.ToolTipText = "スタートアップへの登録管理"
        '
        'tsslaunchMenu
        '
        Me.tsslaunchMenu.Name = "tsslaunchMenu"
        Me.tsslaunchMenu.Size = New System.Drawing.Size(231, 6)
        '
        'tsmRegistryFolder
        '
        Me.tsmRegistryFolder.Name = "tsmRegistryFolder"
        Me.tsmRegistryFolder.Size = New System.Drawing.Size(234, 22)
        Me.tsmRegistryFolder.Text = "ランチメニュー登録フォルダを開く(&E)"
        '
        'tsmRebuild
        '
        Me.tsmRebuild.Name = "tsmRebuild"
        Me.tsmRebuild.Size = New System.Drawing.Size(234, 22)
        Me.tsmRebuild.Text = "ランチメニュー再構築(&R)"
        '
        'tsmSecretMenu
        '
        Me.tsmSecretMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSecretMenuShow, Me.tsmSecretMenuHide})
        Me.tsmSecretMenu.ImageTransparentColor = System.Drawing.Color.Blue
        Me.tsmSecretMenu.Name = "tsmSecretMenu"
        Me.tsmSecretMenu.Size = New System.Drawing.Size(234, 22)
        Me.tsmSecretMenu.Text = "裏メニュー(&S)"
        '
        'tsmSecretMenuShow
        '
        Me.tsmSecretMenuShow.Image = Global.LaunchTime.My.Resources.Resources.Open
        Me.tsmSecretMenuShow.ImageTransparentColor = System.Drawing.Color.Blue
        Me.tsmSecretMenuShow.Name = "tsmSecretMenuShow"
        Me.tsmSecretMenuShow.Size = New System.Drawing.Size(123, 22)
        Me.tsmSecretMenuShow.Text = "見る(&S)"
        '
        'tsmSecretMenuHide
        '
        Me.tsmSecretMenuHide.Image = Global.LaunchTime.My.Resources.Resources.Close
        Me.tsmSecretMenuHide.ImageTransparentColor = System.Drawing.Color.Blue
        Me.tsmSecretMenuHide.Name = "tsmSecretMenuHide"
        Me.tsmSecretMenuHide.Size = New System.Drawing.Size(123, 22)
        Me.tsmSecretMenuHide.Text = "見ない(&H)"
        '
        'fswRegistryItemWatcher
        '
        Me.fswRegistryItemWatcher.EnableRaisingEvents = True
        Me.fswRegistryItemWatcher.SynchronizingObject = Me
        '
        'lnkCopyright
        '
        Me.lnkCopyright.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkCopyright.Location = New System.Drawing.Point(50, 88)
        Me.lnkCopyright.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkCopyright.Name = "lnkCopyright"
        Me.lnkCopyright.Size = New System.Drawing.Size(174, 24)
        Me.lnkCopyright.TabIndex = 4
        Me.lnkCopyright.TabStop = True
        Me.lnkCopyright.Text = "Copyright" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Company"
        Me.lnkCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(12, 118)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(212, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("ＭＳ 明朝", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(50, 12)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(174, 24)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ttpLink
        '
        Me.ttpLink.IsBalloon = True
        Me.ttpLink.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ttpLink.ToolTipTitle = "ドキュメントを開きます。"
        '
        'btnVersion
        '
        Me.btnVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVersion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnVersion.Location = New System.Drawing.Point(50, 60)
        Me.btnVersion.Name = "btnVersion"
        Me.btnVersion.Size = New System.Drawing.Size(174, 22)
        Me.btnVersion.TabIndex = 3
        Me.btnVersion.Text = "btnVersion"
        Me.btnVersion.UseVisualStyleBackColor = True
        '
        'picIcon
        '
        Me.picIcon.Location = New System.Drawing.Point(12, 12)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(32, 100)
        Me.picIcon.TabIndex = 12
        Me.picIcon.TabStop = False
        '
        'lblArchitecture
        '
        Me.lblArchitecture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArchitecture.Location = New System.Drawing.Point(50, 42)
        Me.lblArchitecture.Margin = New System.Windows.Forms.Padding(3)
        Me.lblArchitecture.Name = "lblArchitecture"
        Me.lblArchitecture.Size = New System.Drawing.Size(174, 12)
        Me.lblArchitecture.TabIndex = 2
        Me.lblArchitecture.Text = "Architecture"
        Me.lblArchitecture.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctxLaunchMenu
        '
        Me.ctxLaunchMenu.Name = "ctxAppMenu"
        Me.ctxLaunchMenu.Size = New System.Drawing.Size(61, 4)
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(236, 153)
        Me.Controls.Add(Me.lblArchitecture)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.btnVersion)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lnkCopyright)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.Opacity = 0R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "バージョン情報"
        Me.ctxSystemMenu.ResumeLayout(False)
        CType(Me.fswRegistryItemWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ntfTrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ctxSystemMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxLaunchMenu As ContextMenuStripEx
    Friend WithEvents tsmVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssAbout As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fswRegistryItemWatcher As System.IO.FileSystemWatcher
    Friend WithEvents tssOption As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmSecretMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSecretMenuShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSecretMenuHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lnkCopyright As System.Windows.Forms.LinkLabel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ttpLink As System.Windows.Forms.ToolTip
    Friend WithEvents tsmAutoBoot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsslaunchMenu As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmSetting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnVersion As System.Windows.Forms.Button
    Friend WithEvents tsmRebuild As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrPopupChecker As System.Windows.Forms.Timer
    Friend WithEvents tsmRegistryFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblArchitecture As System.Windows.Forms.Label
    Friend WithEvents tsmQuickManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrCloserChecker As System.Windows.Forms.Timer
End Class
