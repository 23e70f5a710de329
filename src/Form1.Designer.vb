<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.F_Dice = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.F_Crit = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.F_Trial = New System.Windows.Forms.TextBox()
        Me.ShoriBar = New System.Windows.Forms.ProgressBar()
        Me.Asta_Check = New System.Windows.Forms.CheckBox()
        Me.Hit_Check = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(171, 170)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(123, 30)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "計算スタート"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(33, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 21)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "ダイスの個数"
        '
        'F_Dice
        '
        Me.F_Dice.Location = New System.Drawing.Point(171, 35)
        Me.F_Dice.Name = "F_Dice"
        Me.F_Dice.Size = New System.Drawing.Size(100, 19)
        Me.F_Dice.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(33, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 21)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "クリティカル値"
        '
        'F_Crit
        '
        Me.F_Crit.Location = New System.Drawing.Point(171, 80)
        Me.F_Crit.Name = "F_Crit"
        Me.F_Crit.Size = New System.Drawing.Size(100, 19)
        Me.F_Crit.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(33, 127)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 21)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "試行回数"
        '
        'F_Trial
        '
        Me.F_Trial.Location = New System.Drawing.Point(171, 127)
        Me.F_Trial.Name = "F_Trial"
        Me.F_Trial.Size = New System.Drawing.Size(100, 19)
        Me.F_Trial.TabIndex = 14
        '
        'ShoriBar
        '
        Me.ShoriBar.Location = New System.Drawing.Point(12, 223)
        Me.ShoriBar.Name = "ShoriBar"
        Me.ShoriBar.Size = New System.Drawing.Size(458, 23)
        Me.ShoriBar.TabIndex = 15
        '
        'Asta_Check
        '
        Me.Asta_Check.AutoSize = True
        Me.Asta_Check.Location = New System.Drawing.Point(311, 40)
        Me.Asta_Check.Name = "Asta_Check"
        Me.Asta_Check.Size = New System.Drawing.Size(133, 16)
        Me.Asta_Check.TabIndex = 16
        Me.Asta_Check.Text = "消えたダイスに""*""セット"
        Me.Asta_Check.UseVisualStyleBackColor = True
        '
        'Hit_Check
        '
        Me.Hit_Check.AutoSize = True
        Me.Hit_Check.Location = New System.Drawing.Point(311, 75)
        Me.Hit_Check.Name = "Hit_Check"
        Me.Hit_Check.Size = New System.Drawing.Size(94, 16)
        Me.Hit_Check.TabIndex = 17
        Me.Hit_Check.Text = "ダメージも算出"
        Me.Hit_Check.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(482, 266)
        Me.Controls.Add(Me.Hit_Check)
        Me.Controls.Add(Me.Asta_Check)
        Me.Controls.Add(Me.ShoriBar)
        Me.Controls.Add(Me.F_Trial)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.F_Crit)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.F_Dice)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "ダブクロール v1.00"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents F_Dice As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents F_Crit As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents F_Trial As System.Windows.Forms.TextBox
    Friend WithEvents ShoriBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Asta_Check As System.Windows.Forms.CheckBox
    Friend WithEvents Hit_Check As System.Windows.Forms.CheckBox

End Class
