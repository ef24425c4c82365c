<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOption
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpSymbol = New System.Windows.Forms.GroupBox()
        Me.opt点 = New System.Windows.Forms.RadioButton()
        Me.opt未挿入 = New System.Windows.Forms.RadioButton()
        Me.opt円 = New System.Windows.Forms.RadioButton()
        Me.opt分類番号 = New System.Windows.Forms.RadioButton()
        Me.btn設定 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.OptZVal = New System.Windows.Forms.RadioButton()
        Me.OptZokusei = New System.Windows.Forms.RadioButton()
        Me.Chk3D = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optZokuseiM = New System.Windows.Forms.RadioButton()
        Me.optZokuseiCM = New System.Windows.Forms.RadioButton()
        Me.optZokuseiMM = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optODon = New System.Windows.Forms.RadioButton()
        Me.optODoff = New System.Windows.Forms.RadioButton()
        Me.grpSymbol.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSymbol
        '
        Me.grpSymbol.Controls.Add(Me.opt点)
        Me.grpSymbol.Controls.Add(Me.opt未挿入)
        Me.grpSymbol.Controls.Add(Me.opt円)
        Me.grpSymbol.Controls.Add(Me.opt分類番号)
        Me.grpSymbol.Location = New System.Drawing.Point(8, 120)
        Me.grpSymbol.Name = "grpSymbol"
        Me.grpSymbol.Size = New System.Drawing.Size(136, 128)
        Me.grpSymbol.TabIndex = 0
        Me.grpSymbol.TabStop = False
        Me.grpSymbol.Text = "未定義の地図記号"
        '
        'opt点
        '
        Me.opt点.Location = New System.Drawing.Point(16, 72)
        Me.opt点.Name = "opt点"
        Me.opt点.Size = New System.Drawing.Size(112, 16)
        Me.opt点.TabIndex = 3
        Me.opt点.Text = "点を挿入"
        '
        'opt未挿入
        '
        Me.opt未挿入.Location = New System.Drawing.Point(16, 96)
        Me.opt未挿入.Name = "opt未挿入"
        Me.opt未挿入.Size = New System.Drawing.Size(112, 16)
        Me.opt未挿入.TabIndex = 2
        Me.opt未挿入.Text = "挿入しない"
        '
        'opt円
        '
        Me.opt円.Location = New System.Drawing.Point(16, 48)
        Me.opt円.Name = "opt円"
        Me.opt円.Size = New System.Drawing.Size(112, 16)
        Me.opt円.TabIndex = 1
        Me.opt円.Text = "円を挿入"
        '
        'opt分類番号
        '
        Me.opt分類番号.Location = New System.Drawing.Point(16, 24)
        Me.opt分類番号.Name = "opt分類番号"
        Me.opt分類番号.Size = New System.Drawing.Size(112, 16)
        Me.opt分類番号.TabIndex = 0
        Me.opt分類番号.Text = "分類番号を挿入"
        '
        'btn設定
        '
        Me.btn設定.Location = New System.Drawing.Point(69, 256)
        Me.btn設定.Name = "btn設定"
        Me.btn設定.Size = New System.Drawing.Size(136, 32)
        Me.btn設定.TabIndex = 1
        Me.btn設定.Text = "設定"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.OptZVal)
        Me.GroupBox3.Controls.Add(Me.OptZokusei)
        Me.GroupBox3.Controls.Add(Me.Chk3D)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(136, 104)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "標高"
        '
        'OptZVal
        '
        Me.OptZVal.Location = New System.Drawing.Point(40, 64)
        Me.OptZVal.Name = "OptZVal"
        Me.OptZVal.Size = New System.Drawing.Size(72, 24)
        Me.OptZVal.TabIndex = 2
        Me.OptZVal.Text = "標高値"
        '
        'OptZokusei
        '
        Me.OptZokusei.Location = New System.Drawing.Point(40, 40)
        Me.OptZokusei.Name = "OptZokusei"
        Me.OptZokusei.Size = New System.Drawing.Size(64, 24)
        Me.OptZokusei.TabIndex = 1
        Me.OptZokusei.Text = "属性値"
        '
        'Chk3D
        '
        Me.Chk3D.Location = New System.Drawing.Point(16, 16)
        Me.Chk3D.Name = "Chk3D"
        Me.Chk3D.Size = New System.Drawing.Size(64, 24)
        Me.Chk3D.TabIndex = 0
        Me.Chk3D.Text = "三次元"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optZokuseiM)
        Me.GroupBox1.Controls.Add(Me.optZokuseiCM)
        Me.GroupBox1.Controls.Add(Me.optZokuseiMM)
        Me.GroupBox1.Location = New System.Drawing.Point(150, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(116, 104)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "属性値の単位"
        '
        'optZokuseiM
        '
        Me.optZokuseiM.AutoSize = True
        Me.optZokuseiM.Location = New System.Drawing.Point(16, 72)
        Me.optZokuseiM.Name = "optZokuseiM"
        Me.optZokuseiM.Size = New System.Drawing.Size(32, 16)
        Me.optZokuseiM.TabIndex = 2
        Me.optZokuseiM.Text = "m"
        Me.optZokuseiM.UseVisualStyleBackColor = True
        '
        'optZokuseiCM
        '
        Me.optZokuseiCM.AutoSize = True
        Me.optZokuseiCM.Location = New System.Drawing.Point(16, 48)
        Me.optZokuseiCM.Name = "optZokuseiCM"
        Me.optZokuseiCM.Size = New System.Drawing.Size(38, 16)
        Me.optZokuseiCM.TabIndex = 1
        Me.optZokuseiCM.Text = "cm"
        Me.optZokuseiCM.UseVisualStyleBackColor = True
        '
        'optZokuseiMM
        '
        Me.optZokuseiMM.AutoSize = True
        Me.optZokuseiMM.Checked = True
        Me.optZokuseiMM.Location = New System.Drawing.Point(16, 24)
        Me.optZokuseiMM.Name = "optZokuseiMM"
        Me.optZokuseiMM.Size = New System.Drawing.Size(89, 16)
        Me.optZokuseiMM.TabIndex = 0
        Me.optZokuseiMM.TabStop = True
        Me.optZokuseiMM.Text = "mm (規定値)"
        Me.optZokuseiMM.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optODoff)
        Me.GroupBox2.Controls.Add(Me.optODon)
        Me.GroupBox2.Location = New System.Drawing.Point(150, 120)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(116, 77)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "オブジェクトデータ"
        '
        'optODon
        '
        Me.optODon.AutoSize = True
        Me.optODon.Location = New System.Drawing.Point(13, 27)
        Me.optODon.Name = "optODon"
        Me.optODon.Size = New System.Drawing.Size(41, 16)
        Me.optODon.TabIndex = 0
        Me.optODon.TabStop = True
        Me.optODon.Text = "オン"
        Me.optODon.UseVisualStyleBackColor = True
        '
        'optODoff
        '
        Me.optODoff.AutoSize = True
        Me.optODoff.Location = New System.Drawing.Point(13, 55)
        Me.optODoff.Name = "optODoff"
        Me.optODoff.Size = New System.Drawing.Size(40, 16)
        Me.optODoff.TabIndex = 1
        Me.optODoff.TabStop = True
        Me.optODoff.Text = "オフ"
        Me.optODoff.UseVisualStyleBackColor = True
        '
        'frmOption
        '
        Me.AcceptButton = Me.btn設定
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(275, 296)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btn設定)
        Me.Controls.Add(Me.grpSymbol)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOption"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "作図オプション"
        Me.grpSymbol.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents opt分類番号 As System.Windows.Forms.RadioButton
    Friend WithEvents opt円 As System.Windows.Forms.RadioButton
    Friend WithEvents opt未挿入 As System.Windows.Forms.RadioButton
    Friend WithEvents opt点 As System.Windows.Forms.RadioButton
    Friend WithEvents btn設定 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents grpSymbol As System.Windows.Forms.GroupBox
    Friend WithEvents Chk3D As System.Windows.Forms.CheckBox
    Friend WithEvents OptZokusei As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optZokuseiM As System.Windows.Forms.RadioButton
    Friend WithEvents optZokuseiCM As System.Windows.Forms.RadioButton
    Friend WithEvents optZokuseiMM As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optODoff As System.Windows.Forms.RadioButton
    Friend WithEvents optODon As System.Windows.Forms.RadioButton
    Friend WithEvents OptZVal As System.Windows.Forms.RadioButton
End Class
