<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class progress
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請勿使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.b2 = New System.Windows.Forms.Button()
        Me.b3 = New System.Windows.Forms.Button()
        Me.b1 = New System.Windows.Forms.Button()
        Me.gv = New System.Windows.Forms.DataGridView()
        Me.lab = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2.SuspendLayout()
        CType(Me.gv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.b2)
        Me.Panel2.Controls.Add(Me.b3)
        Me.Panel2.Controls.Add(Me.b1)
        Me.Panel2.Controls.Add(Me.gv)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 52)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(578, 390)
        Me.Panel2.TabIndex = 4
        '
        'b2
        '
        Me.b2.Enabled = False
        Me.b2.Location = New System.Drawing.Point(223, 347)
        Me.b2.Name = "b2"
        Me.b2.Size = New System.Drawing.Size(107, 29)
        Me.b2.TabIndex = 49
        Me.b2.Text = "開啟錯誤檔"
        Me.b2.UseVisualStyleBackColor = True
        '
        'b3
        '
        Me.b3.Enabled = False
        Me.b3.Location = New System.Drawing.Point(356, 347)
        Me.b3.Name = "b3"
        Me.b3.Size = New System.Drawing.Size(69, 29)
        Me.b3.TabIndex = 48
        Me.b3.Text = "關閉"
        Me.b3.UseVisualStyleBackColor = True
        '
        'b1
        '
        Me.b1.Enabled = False
        Me.b1.Location = New System.Drawing.Point(96, 347)
        Me.b1.Name = "b1"
        Me.b1.Size = New System.Drawing.Size(100, 29)
        Me.b1.TabIndex = 47
        Me.b1.Text = "開啟評分檔"
        Me.b1.UseVisualStyleBackColor = True
        '
        'gv
        '
        Me.gv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gv.Dock = System.Windows.Forms.DockStyle.Top
        Me.gv.Location = New System.Drawing.Point(0, 0)
        Me.gv.Name = "gv"
        Me.gv.RowTemplate.Height = 24
        Me.gv.Size = New System.Drawing.Size(578, 300)
        Me.gv.TabIndex = 1
        '
        'lab
        '
        Me.lab.AutoSize = True
        Me.lab.Font = New System.Drawing.Font("微軟正黑體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lab.ForeColor = System.Drawing.Color.Red
        Me.lab.Location = New System.Drawing.Point(12, 15)
        Me.lab.Name = "lab"
        Me.lab.Size = New System.Drawing.Size(0, 24)
        Me.lab.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lab)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(578, 52)
        Me.Panel1.TabIndex = 3
        '
        'progress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 442)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "progress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "評分處理中"
        Me.Panel2.ResumeLayout(False)
        CType(Me.gv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents gv As System.Windows.Forms.DataGridView
    Public WithEvents b2 As System.Windows.Forms.Button
    Public WithEvents b3 As System.Windows.Forms.Button
    Public WithEvents b1 As System.Windows.Forms.Button
    Public WithEvents lab As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
