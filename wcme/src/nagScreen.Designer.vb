<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class nagScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtNagText = New System.Windows.Forms.TextBox
        Me.BtnProceed = New System.Windows.Forms.Button
        Me.btnRegister = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtNagText
        '
        Me.txtNagText.BackColor = System.Drawing.SystemColors.Control
        Me.txtNagText.Location = New System.Drawing.Point(3, 40)
        Me.txtNagText.Multiline = True
        Me.txtNagText.Name = "txtNagText"
        Me.txtNagText.ReadOnly = True
        Me.txtNagText.Size = New System.Drawing.Size(350, 166)
        Me.txtNagText.TabIndex = 2
        Me.txtNagText.TabStop = False
        '
        'BtnProceed
        '
        Me.BtnProceed.Location = New System.Drawing.Point(188, 215)
        Me.BtnProceed.Name = "BtnProceed"
        Me.BtnProceed.Size = New System.Drawing.Size(75, 23)
        Me.BtnProceed.TabIndex = 1
        Me.BtnProceed.Text = "&Proceed"
        Me.BtnProceed.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(269, 215)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(75, 23)
        Me.btnRegister.TabIndex = 2
        Me.btnRegister.Text = "&Register"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(166, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "WinLINK Remote SELDAREL"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(234, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "(c) 1996-2008 Example Software Ltd."
        '
        'nagScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(357, 246)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.BtnProceed)
        Me.Controls.Add(Me.txtNagText)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "nagScreen"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Product Registration Information"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNagText As System.Windows.Forms.TextBox
    Friend WithEvents BtnProceed As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
