Imports System.Xml.Serialization


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WizardForm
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MsgLabel = New System.Windows.Forms.Label()
        Me.Btn_3 = New System.Windows.Forms.Button()
        Me.Btn_2 = New System.Windows.Forms.Button()
        Me.Btn_1 = New System.Windows.Forms.Button()
        Me.Btn_4 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PB2 = New System.Windows.Forms.PictureBox()
        Me.PB3 = New System.Windows.Forms.PictureBox()
        Me.PB1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PB2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MsgLabel
        '
        Me.MsgLabel.AutoSize = True
        Me.MsgLabel.Location = New System.Drawing.Point(17, 15)
        Me.MsgLabel.Name = "MsgLabel"
        Me.MsgLabel.Size = New System.Drawing.Size(38, 12)
        Me.MsgLabel.TabIndex = 1
        Me.MsgLabel.Text = "Label1"
        '
        'Btn_3
        '
        Me.Btn_3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Btn_3.Location = New System.Drawing.Point(229, 138)
        Me.Btn_3.Name = "Btn_3"
        Me.Btn_3.Size = New System.Drawing.Size(74, 21)
        Me.Btn_3.TabIndex = 5
        Me.Btn_3.Text = "1"
        '
        'Btn_2
        '
        Me.Btn_2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Btn_2.Location = New System.Drawing.Point(149, 138)
        Me.Btn_2.Name = "Btn_2"
        Me.Btn_2.Size = New System.Drawing.Size(74, 21)
        Me.Btn_2.TabIndex = 4
        Me.Btn_2.Text = "1"
        '
        'Btn_1
        '
        Me.Btn_1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Btn_1.Location = New System.Drawing.Point(69, 138)
        Me.Btn_1.Name = "Btn_1"
        Me.Btn_1.Size = New System.Drawing.Size(74, 21)
        Me.Btn_1.TabIndex = 3
        Me.Btn_1.Text = "1"
        '
        'Btn_4
        '
        Me.Btn_4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Btn_4.Location = New System.Drawing.Point(309, 138)
        Me.Btn_4.Name = "Btn_4"
        Me.Btn_4.Size = New System.Drawing.Size(74, 21)
        Me.Btn_4.TabIndex = 6
        Me.Btn_4.Text = "1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "座標系の設定"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "対象範囲の設定"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(27, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 12)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.MsgLabel)
        Me.GroupBox1.Controls.Add(Me.Btn_4)
        Me.GroupBox1.Controls.Add(Me.Btn_1)
        Me.GroupBox1.Controls.Add(Me.Btn_2)
        Me.GroupBox1.Controls.Add(Me.Btn_3)
        Me.GroupBox1.Location = New System.Drawing.Point(121, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(389, 172)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        '
        'PB2
        '
        Me.PB2.Location = New System.Drawing.Point(11, 52)
        Me.PB2.Name = "PB2"
        Me.PB2.Size = New System.Drawing.Size(9, 17)
        Me.PB2.TabIndex = 12
        Me.PB2.TabStop = False
        '
        'PB3
        '
        Me.PB3.Location = New System.Drawing.Point(12, 90)
        Me.PB3.Name = "PB3"
        Me.PB3.Size = New System.Drawing.Size(9, 17)
        Me.PB3.TabIndex = 13
        Me.PB3.TabStop = False
        '
        'PB1
        '
        Me.PB1.Location = New System.Drawing.Point(11, 17)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(9, 17)
        Me.PB1.TabIndex = 14
        Me.PB1.TabStop = False
        '
        'WizardForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(519, 189)
        Me.Controls.Add(Me.PB1)
        Me.Controls.Add(Me.PB3)
        Me.Controls.Add(Me.PB2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizardForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ベースマップ設定"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PB2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MsgLabel As System.Windows.Forms.Label
    Friend WithEvents Btn_3 As System.Windows.Forms.Button
    Friend WithEvents Btn_2 As System.Windows.Forms.Button
    Friend WithEvents Btn_1 As System.Windows.Forms.Button
    Friend WithEvents Btn_4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PB2 As System.Windows.Forms.PictureBox
    Friend WithEvents PB3 As System.Windows.Forms.PictureBox
    Friend WithEvents PB1 As System.Windows.Forms.PictureBox
End Class
