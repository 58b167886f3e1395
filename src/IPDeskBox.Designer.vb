<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IPDeskBox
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents TrmIP As System.Windows.Forms.Timer
    Friend WithEvents TrmLink As System.Windows.Forms.Timer
    Friend WithEvents BtnLink As System.Windows.Forms.Button
    Friend WithEvents BtnMove As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPDeskBox))
        Me.TrmIP = New System.Windows.Forms.Timer(Me.components)
        Me.TrmLink = New System.Windows.Forms.Timer(Me.components)
        Me.BtnLink = New System.Windows.Forms.Button
        Me.BtnMove = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TrmIP
        '
        Me.TrmIP.Interval = 2000
        '
        'TrmLink
        '
        Me.TrmLink.Interval = 1000
        '
        'BtnLink
        '
        Me.BtnLink.Location = New System.Drawing.Point(36, 0)
        Me.BtnLink.Name = "BtnLink"
        Me.BtnLink.Size = New System.Drawing.Size(57, 22)
        Me.BtnLink.TabIndex = 1
        Me.BtnLink.Text = "Link"
        Me.BtnLink.UseVisualStyleBackColor = True
        Me.BtnLink.Visible = False
        '
        'BtnMove
        '
        Me.BtnMove.Location = New System.Drawing.Point(0, 0)
        Me.BtnMove.Name = "BtnMove"
        Me.BtnMove.Size = New System.Drawing.Size(40, 22)
        Me.BtnMove.TabIndex = 4
        Me.BtnMove.Text = "Move"
        Me.BtnMove.UseVisualStyleBackColor = True
        Me.BtnMove.Visible = False
        '
        'IPDeskBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Red
        Me.ClientSize = New System.Drawing.Size(120, 539)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnMove)
        Me.Controls.Add(Me.BtnLink)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 554)
        Me.Name = "IPDeskBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "IPDeskBox"
        Me.TransparencyKey = System.Drawing.Color.Red
        Me.ResumeLayout(False)

    End Sub

End Class
