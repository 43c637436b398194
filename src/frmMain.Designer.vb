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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cmdEnd = New System.Windows.Forms.Button()
        Me.cmdToFolder = New System.Windows.Forms.Button()
        Me.txt60Path = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdFromFolder = New System.Windows.Forms.Button()
        Me.txt61Path = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Btn61to60 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(10, 287)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(29, 18)
        Me.lblVersion.TabIndex = 33
        Me.lblVersion.Text = "Ver."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(453, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(179, 48)
        Me.PictureBox1.TabIndex = 32
        Me.PictureBox1.TabStop = False
        '
        'cmdEnd
        '
        Me.cmdEnd.Font = New System.Drawing.Font("メイリオ", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdEnd.Location = New System.Drawing.Point(510, 257)
        Me.cmdEnd.Name = "cmdEnd"
        Me.cmdEnd.Size = New System.Drawing.Size(110, 42)
        Me.cmdEnd.TabIndex = 29
        Me.cmdEnd.Text = "終　了"
        Me.cmdEnd.UseVisualStyleBackColor = True
        '
        'cmdToFolder
        '
        Me.cmdToFolder.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdToFolder.Location = New System.Drawing.Point(570, 125)
        Me.cmdToFolder.Name = "cmdToFolder"
        Me.cmdToFolder.Size = New System.Drawing.Size(50, 25)
        Me.cmdToFolder.TabIndex = 25
        Me.cmdToFolder.Text = "参照"
        Me.cmdToFolder.UseVisualStyleBackColor = True
        '
        'txt60Path
        '
        Me.txt60Path.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt60Path.Location = New System.Drawing.Point(21, 125)
        Me.txt60Path.Name = "txt60Path"
        Me.txt60Path.Size = New System.Drawing.Size(543, 25)
        Me.txt60Path.TabIndex = 24
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(19, 105)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(164, 18)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "変換後データ出力先フォルダ"
        '
        'cmdFromFolder
        '
        Me.cmdFromFolder.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdFromFolder.Location = New System.Drawing.Point(570, 77)
        Me.cmdFromFolder.Name = "cmdFromFolder"
        Me.cmdFromFolder.Size = New System.Drawing.Size(50, 25)
        Me.cmdFromFolder.TabIndex = 22
        Me.cmdFromFolder.Text = "参照"
        Me.cmdFromFolder.UseVisualStyleBackColor = True
        '
        'txt61Path
        '
        Me.txt61Path.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt61Path.Location = New System.Drawing.Point(20, 77)
        Me.txt61Path.Name = "txt61Path"
        Me.txt61Path.Size = New System.Drawing.Size(544, 25)
        Me.txt61Path.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(154, 18)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "変換元V6.1データフォルダ"
        '
        'Btn61to60
        '
        Me.Btn61to60.Font = New System.Drawing.Font("メイリオ", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Btn61to60.Location = New System.Drawing.Point(188, 168)
        Me.Btn61to60.Name = "Btn61to60"
        Me.Btn61to60.Size = New System.Drawing.Size(209, 68)
        Me.Btn61to60.TabIndex = 19
        Me.Btn61to60.Text = "Ver.6.1 → Ver.6.0 変換"
        Me.Btn61to60.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(414, 24)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Ver.6.1 → Ver.6.0のデータベースの変換を行います。"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(632, 311)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdEnd)
        Me.Controls.Add(Me.cmdToFolder)
        Me.Controls.Add(Me.txt60Path)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdFromFolder)
        Me.Controls.Add(Me.txt61Path)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Btn61to60)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmMain"
        Me.Text = "SEIKO水泳リザルトシステム V6.1→V6.0用 競泳DBコンバータ"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVersion As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents cmdEnd As Button
    Friend WithEvents cmdToFolder As Button
    Friend WithEvents txt60Path As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cmdFromFolder As Button
    Friend WithEvents txt61Path As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Btn61to60 As Button
    Friend WithEvents Label1 As Label
End Class
