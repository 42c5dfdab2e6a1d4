Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class eProcess
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <DebuggerNonUserCode()> _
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
    '請不要使用程式碼編輯器進行修改。
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lab = New System.Windows.Forms.Label()
        Me.pg = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lab
        '
        Me.lab.AutoSize = True
        Me.lab.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lab.ForeColor = System.Drawing.Color.Blue
        Me.lab.Location = New System.Drawing.Point(12, 28)
        Me.lab.Name = "lab"
        Me.lab.Size = New System.Drawing.Size(187, 21)
        Me.lab.TabIndex = 3
        Me.lab.Text = "目前正在評 101 題"
        Me.lab.UseWaitCursor = True
        '
        'pg
        '
        Me.pg.Location = New System.Drawing.Point(14, 75)
        Me.pg.Maximum = 10000
        Me.pg.Name = "pg"
        Me.pg.Size = New System.Drawing.Size(522, 25)
        Me.pg.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pg.TabIndex = 2
        Me.pg.UseWaitCursor = True
        '
        'eProcess
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(548, 126)
        Me.ControlBox = False
        Me.Controls.Add(Me.lab)
        Me.Controls.Add(Me.pg)
        Me.Name = "eProcess"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "eProcess"
        Me.TopMost = True
        Me.UseWaitCursor = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lab As System.Windows.Forms.Label
    Public WithEvents pg As System.Windows.Forms.ProgressBar
End Class
