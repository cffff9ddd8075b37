<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderTBox = New System.Windows.Forms.TextBox()
        Me.SelectBtn = New System.Windows.Forms.Button()
        Me.StatLbl = New System.Windows.Forms.Label()
        Me.DoBtn = New System.Windows.Forms.Button()
        Me.PBar = New System.Windows.Forms.ProgressBar()
        Me.ChkBox = New System.Windows.Forms.CheckBox()
        Me.RBtn2 = New System.Windows.Forms.RadioButton()
        Me.RBtn4 = New System.Windows.Forms.RadioButton()
        Me.TTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "対象フォルダ："
        Me.TTip.SetToolTip(Me.Label1, "結合写真の入ったフォルダを指定してください。")
        '
        'FolderTBox
        '
        Me.FolderTBox.Location = New System.Drawing.Point(72, 6)
        Me.FolderTBox.Name = "FolderTBox"
        Me.FolderTBox.ReadOnly = True
        Me.FolderTBox.Size = New System.Drawing.Size(332, 19)
        Me.FolderTBox.TabIndex = 1
        Me.TTip.SetToolTip(Me.FolderTBox, "出力フォルダもここに生成")
        '
        'SelectBtn
        '
        Me.SelectBtn.Location = New System.Drawing.Point(410, 2)
        Me.SelectBtn.Name = "SelectBtn"
        Me.SelectBtn.Size = New System.Drawing.Size(53, 26)
        Me.SelectBtn.TabIndex = 2
        Me.SelectBtn.Text = "①選択"
        Me.TTip.SetToolTip(Me.SelectBtn, "対象写真のフォルダを指定してね。")
        Me.SelectBtn.UseVisualStyleBackColor = True
        '
        'StatLbl
        '
        Me.StatLbl.AutoSize = True
        Me.StatLbl.Location = New System.Drawing.Point(5, 36)
        Me.StatLbl.Name = "StatLbl"
        Me.StatLbl.Size = New System.Drawing.Size(53, 12)
        Me.StatLbl.TabIndex = 3
        Me.StatLbl.Text = "写真数：0"
        Me.TTip.SetToolTip(Me.StatLbl, "元写真枚数")
        '
        'DoBtn
        '
        Me.DoBtn.Enabled = False
        Me.DoBtn.Location = New System.Drawing.Point(410, 30)
        Me.DoBtn.Name = "DoBtn"
        Me.DoBtn.Size = New System.Drawing.Size(53, 29)
        Me.DoBtn.TabIndex = 4
        Me.DoBtn.Text = "②作成"
        Me.TTip.SetToolTip(Me.DoBtn, "ハガキサイズで4枚結合がおススメ。")
        Me.DoBtn.UseVisualStyleBackColor = True
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(304, 35)
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(100, 18)
        Me.PBar.TabIndex = 5
        Me.TTip.SetToolTip(Me.PBar, "結合処理の進捗")
        '
        'ChkBox
        '
        Me.ChkBox.AutoSize = True
        Me.ChkBox.Location = New System.Drawing.Point(200, 37)
        Me.ChkBox.Name = "ChkBox"
        Me.ChkBox.Size = New System.Drawing.Size(83, 16)
        Me.ChkBox.TabIndex = 6
        Me.ChkBox.Text = "ハガキサイズ"
        Me.TTip.SetToolTip(Me.ChkBox, "KGハガキサイズで出力")
        Me.ChkBox.UseVisualStyleBackColor = True
        '
        'RBtn2
        '
        Me.RBtn2.AutoSize = True
        Me.RBtn2.Location = New System.Drawing.Point(110, 37)
        Me.RBtn2.Name = "RBtn2"
        Me.RBtn2.Size = New System.Drawing.Size(29, 16)
        Me.RBtn2.TabIndex = 7
        Me.RBtn2.Text = "2"
        Me.TTip.SetToolTip(Me.RBtn2, "２枚を結合し１枚に")
        Me.RBtn2.UseVisualStyleBackColor = True
        '
        'RBtn4
        '
        Me.RBtn4.AutoSize = True
        Me.RBtn4.Checked = True
        Me.RBtn4.Location = New System.Drawing.Point(145, 37)
        Me.RBtn4.Name = "RBtn4"
        Me.RBtn4.Size = New System.Drawing.Size(29, 16)
        Me.RBtn4.TabIndex = 8
        Me.RBtn4.TabStop = True
        Me.RBtn4.Text = "4"
        Me.TTip.SetToolTip(Me.RBtn4, "４枚を結合し１枚に")
        Me.RBtn4.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 64)
        Me.Controls.Add(Me.RBtn4)
        Me.Controls.Add(Me.RBtn2)
        Me.Controls.Add(Me.ChkBox)
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.DoBtn)
        Me.Controls.Add(Me.StatLbl)
        Me.Controls.Add(Me.SelectBtn)
        Me.Controls.Add(Me.FolderTBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MainForm"
        Me.Text = "PicMerger1.0"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolderTBox As System.Windows.Forms.TextBox
    Friend WithEvents SelectBtn As System.Windows.Forms.Button
    Friend WithEvents StatLbl As System.Windows.Forms.Label
    Friend WithEvents DoBtn As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ChkBox As System.Windows.Forms.CheckBox
    Friend WithEvents RBtn2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBtn4 As System.Windows.Forms.RadioButton
    Friend WithEvents TTip As System.Windows.Forms.ToolTip

End Class
