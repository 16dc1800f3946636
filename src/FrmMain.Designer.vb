<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblProjectFile = New System.Windows.Forms.Label()
        Me.txtProjectFile = New System.Windows.Forms.TextBox()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.cmbCode = New System.Windows.Forms.ComboBox()
        Me.lblBmpType = New System.Windows.Forms.Label()
        Me.cmbBmpType = New System.Windows.Forms.ComboBox()
        Me.lblCompiler = New System.Windows.Forms.Label()
        Me.txtCompiler = New System.Windows.Forms.TextBox()
        Me.lblGenFolder = New System.Windows.Forms.Label()
        Me.txtGenFolder = New System.Windows.Forms.TextBox()
        Me.chkBitmap1 = New System.Windows.Forms.RadioButton()
        Me.chkBitmap2 = New System.Windows.Forms.RadioButton()
        Me.chkProcAll = New System.Windows.Forms.CheckBox()
        Me.chkImgOnly = New System.Windows.Forms.CheckBox()
        Me.btnExec = New System.Windows.Forms.Button()
        Me.btnErr = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblProjectFile
        '
        Me.lblProjectFile.AutoSize = True
        Me.lblProjectFile.Location = New System.Drawing.Point(12, 15)
        Me.lblProjectFile.Name = "lblProjectFile"
        Me.lblProjectFile.Size = New System.Drawing.Size(150, 12)
        Me.lblProjectFile.TabIndex = 0
        Me.lblProjectFile.Text = "プロジェクトファイル"
        '
        'txtProjectFile
        '
        Me.txtProjectFile.Location = New System.Drawing.Point(170, 12)
        Me.txtProjectFile.Name = "txtProjectFile"
        Me.txtProjectFile.Size = New System.Drawing.Size(400, 19)
        Me.txtProjectFile.TabIndex = 1
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.Location = New System.Drawing.Point(12, 45)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(150, 12)
        Me.lblCode.TabIndex = 2
        Me.lblCode.Text = "ソースコード"
        '
        'cmbCode
        '
        Me.cmbCode.FormattingEnabled = True
        Me.cmbCode.Items.AddRange(New Object() {"UTF-8N", "UTF-8", "shift_jis"})
        Me.cmbCode.Location = New System.Drawing.Point(170, 42)
        Me.cmbCode.Name = "cmbCode"
        Me.cmbCode.Size = New System.Drawing.Size(120, 20)
        Me.cmbCode.TabIndex = 3
        '
        'lblBmpType
        '
        Me.lblBmpType.AutoSize = True
        Me.lblBmpType.Location = New System.Drawing.Point(310, 45)
        Me.lblBmpType.Name = "lblBmpType"
        Me.lblBmpType.Size = New System.Drawing.Size(100, 12)
        Me.lblBmpType.TabIndex = 4
        Me.lblBmpType.Text = "イメージ形式"
        '
        'cmbBmpType
        '
        Me.cmbBmpType.FormattingEnabled = True
        Me.cmbBmpType.Items.AddRange(New Object() {"Bmp", "Png", "Jpeg", "Gif"})
        Me.cmbBmpType.Location = New System.Drawing.Point(420, 42)
        Me.cmbBmpType.Name = "cmbBmpType"
        Me.cmbBmpType.Size = New System.Drawing.Size(120, 20)
        Me.cmbBmpType.TabIndex = 5
        '
        'lblCompiler
        '
        Me.lblCompiler.AutoSize = True
        Me.lblCompiler.Location = New System.Drawing.Point(12, 75)
        Me.lblCompiler.Name = "lblCompiler"
        Me.lblCompiler.Size = New System.Drawing.Size(150, 12)
        Me.lblCompiler.TabIndex = 6
        Me.lblCompiler.Text = "VisualStudio実行ファイル"
        '
        'txtCompiler
        '
        Me.txtCompiler.Location = New System.Drawing.Point(170, 72)
        Me.txtCompiler.Name = "txtCompiler"
        Me.txtCompiler.Size = New System.Drawing.Size(400, 19)
        Me.txtCompiler.TabIndex = 7
        '
        'lblGenFolder
        '
        Me.lblGenFolder.AutoSize = True
        Me.lblGenFolder.Location = New System.Drawing.Point(12, 105)
        Me.lblGenFolder.Name = "lblGenFolder"
        Me.lblGenFolder.Size = New System.Drawing.Size(150, 12)
        Me.lblGenFolder.TabIndex = 8
        Me.lblGenFolder.Text = "ドキュメント生成フォルダ"
        '
        'txtGenFolder
        '
        Me.txtGenFolder.Location = New System.Drawing.Point(170, 102)
        Me.txtGenFolder.Name = "txtGenFolder"
        Me.txtGenFolder.Size = New System.Drawing.Size(400, 19)
        Me.txtGenFolder.TabIndex = 9
        '
        'chkBitmap1
        '
        Me.chkBitmap1.Location = New System.Drawing.Point(170, 132)
        Me.chkBitmap1.Name = "chkBitmap1"
        Me.chkBitmap1.Size = New System.Drawing.Size(150, 16)
        Me.chkBitmap1.TabIndex = 10
        Me.chkBitmap1.Text = "ウィンドウ全体"
        Me.chkBitmap1.UseVisualStyleBackColor = True
        '
        'chkBitmap2
        '
        Me.chkBitmap2.Location = New System.Drawing.Point(330, 132)
        Me.chkBitmap2.Name = "chkBitmap2"
        Me.chkBitmap2.Size = New System.Drawing.Size(150, 16)
        Me.chkBitmap2.TabIndex = 11
        Me.chkBitmap2.Text = "クライアント領域のみ"
        Me.chkBitmap2.UseVisualStyleBackColor = True
        '
        'chkProcAll
        '
        Me.chkProcAll.Location = New System.Drawing.Point(170, 160)
        Me.chkProcAll.Name = "chkProcAll"
        Me.chkProcAll.Size = New System.Drawing.Size(150, 16)
        Me.chkProcAll.TabIndex = 12
        Me.chkProcAll.Text = "全フォーム処理"
        Me.chkProcAll.UseVisualStyleBackColor = True
        '
        'chkImgOnly
        '
        Me.chkImgOnly.Location = New System.Drawing.Point(330, 160)
        Me.chkImgOnly.Name = "chkImgOnly"
        Me.chkImgOnly.Size = New System.Drawing.Size(150, 16)
        Me.chkImgOnly.TabIndex = 13
        Me.chkImgOnly.Text = "イメージのみ"
        Me.chkImgOnly.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.Location = New System.Drawing.Point(380, 190)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(90, 25)
        Me.btnExec.TabIndex = 14
        Me.btnExec.Text = "実行"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'btnErr
        '
        Me.btnErr.Location = New System.Drawing.Point(480, 190)
        Me.btnErr.Name = "btnErr"
        Me.btnErr.Size = New System.Drawing.Size(90, 25)
        Me.btnErr.TabIndex = 15
        Me.btnErr.Text = "エラー表示"
        Me.btnErr.UseVisualStyleBackColor = True
        Me.btnErr.Enabled = False
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 227)
        Me.Controls.Add(Me.btnErr)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.chkImgOnly)
        Me.Controls.Add(Me.chkProcAll)
        Me.Controls.Add(Me.chkBitmap2)
        Me.Controls.Add(Me.chkBitmap1)
        Me.Controls.Add(Me.txtGenFolder)
        Me.Controls.Add(Me.lblGenFolder)
        Me.Controls.Add(Me.txtCompiler)
        Me.Controls.Add(Me.lblCompiler)
        Me.Controls.Add(Me.cmbBmpType)
        Me.Controls.Add(Me.lblBmpType)
        Me.Controls.Add(Me.cmbCode)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.txtProjectFile)
        Me.Controls.Add(Me.lblProjectFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.Text = "FENTELOR フォームレイアウト画像生成"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblProjectFile As System.Windows.Forms.Label
    Friend WithEvents txtProjectFile As System.Windows.Forms.TextBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents cmbCode As System.Windows.Forms.ComboBox
    Friend WithEvents lblBmpType As System.Windows.Forms.Label
    Friend WithEvents cmbBmpType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCompiler As System.Windows.Forms.Label
    Friend WithEvents txtCompiler As System.Windows.Forms.TextBox
    Friend WithEvents lblGenFolder As System.Windows.Forms.Label
    Friend WithEvents txtGenFolder As System.Windows.Forms.TextBox
    Friend WithEvents chkBitmap1 As System.Windows.Forms.RadioButton
    Friend WithEvents chkBitmap2 As System.Windows.Forms.RadioButton
    Friend WithEvents chkProcAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkImgOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents btnErr As System.Windows.Forms.Button
End Class
