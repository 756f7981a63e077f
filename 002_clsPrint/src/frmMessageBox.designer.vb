<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessageBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessageBox))
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdButton4 = New System.Windows.Forms.Button()
        Me.cmdButton3 = New System.Windows.Forms.Button()
        Me.cmdButton2 = New System.Windows.Forms.Button()
        Me.cmdButton1 = New System.Windows.Forms.Button()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.picDisplay = New System.Windows.Forms.PictureBox()
        CType(Me.picDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(135, 42)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(273, 88)
        Me.lblMessage.TabIndex = 20
        Me.lblMessage.Text = "lblMessage"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdButton4
        '
        Me.cmdButton4.Location = New System.Drawing.Point(332, 147)
        Me.cmdButton4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdButton4.Name = "cmdButton4"
        Me.cmdButton4.Size = New System.Drawing.Size(76, 29)
        Me.cmdButton4.TabIndex = 19
        Me.cmdButton4.Text = "Button4"
        Me.cmdButton4.UseVisualStyleBackColor = True
        '
        'cmdButton3
        '
        Me.cmdButton3.Location = New System.Drawing.Point(226, 147)
        Me.cmdButton3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdButton3.Name = "cmdButton3"
        Me.cmdButton3.Size = New System.Drawing.Size(76, 29)
        Me.cmdButton3.TabIndex = 18
        Me.cmdButton3.Text = "Button3"
        Me.cmdButton3.UseVisualStyleBackColor = True
        '
        'cmdButton2
        '
        Me.cmdButton2.Location = New System.Drawing.Point(118, 147)
        Me.cmdButton2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdButton2.Name = "cmdButton2"
        Me.cmdButton2.Size = New System.Drawing.Size(76, 29)
        Me.cmdButton2.TabIndex = 17
        Me.cmdButton2.Text = "Button2"
        Me.cmdButton2.UseVisualStyleBackColor = True
        '
        'cmdButton1
        '
        Me.cmdButton1.Location = New System.Drawing.Point(13, 147)
        Me.cmdButton1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdButton1.Name = "cmdButton1"
        Me.cmdButton1.Size = New System.Drawing.Size(76, 29)
        Me.cmdButton1.TabIndex = 16
        Me.cmdButton1.Text = "Button1"
        Me.cmdButton1.UseVisualStyleBackColor = True
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.lblCaption.ForeColor = System.Drawing.Color.Black
        Me.lblCaption.Location = New System.Drawing.Point(0, -2)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(429, 30)
        Me.lblCaption.TabIndex = 15
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picDisplay
        '
        Me.picDisplay.Location = New System.Drawing.Point(13, 42)
        Me.picDisplay.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.picDisplay.Name = "picDisplay"
        Me.picDisplay.Size = New System.Drawing.Size(87, 88)
        Me.picDisplay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picDisplay.TabIndex = 14
        Me.picDisplay.TabStop = False
        '
        'frmMessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(430, 196)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdButton4)
        Me.Controls.Add(Me.cmdButton3)
        Me.Controls.Add(Me.cmdButton2)
        Me.Controls.Add(Me.cmdButton1)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.picDisplay)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmMessageBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.White
        CType(Me.picDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdButton4 As System.Windows.Forms.Button
    Friend WithEvents cmdButton3 As System.Windows.Forms.Button
    Friend WithEvents cmdButton2 As System.Windows.Forms.Button
    Friend WithEvents cmdButton1 As System.Windows.Forms.Button
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents picDisplay As System.Windows.Forms.PictureBox
End Class
