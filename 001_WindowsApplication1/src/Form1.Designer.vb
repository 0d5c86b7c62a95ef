<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.cbExplicit = New System.Windows.Forms.CheckBox()
        Me.DoWorkBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(356, 26)
        Me.TextBox1.TabIndex = 0
        '
        'cbExplicit
        '
        Me.cbExplicit.AutoSize = True
        Me.cbExplicit.Checked = True
        Me.cbExplicit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbExplicit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cbExplicit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbExplicit.Location = New System.Drawing.Point(0, 89)
        Me.cbExplicit.Name = "cbExplicit"
        Me.cbExplicit.Size = New System.Drawing.Size(356, 24)
        Me.cbExplicit.TabIndex = 2
        Me.cbExplicit.Text = "Explicity Set The User Interface Thread"
        Me.cbExplicit.UseVisualStyleBackColor = True
        '
        'DoWorkBtn
        '
        Me.DoWorkBtn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoWorkBtn.Location = New System.Drawing.Point(0, 26)
        Me.DoWorkBtn.Name = "DoWorkBtn"
        Me.DoWorkBtn.Size = New System.Drawing.Size(356, 63)
        Me.DoWorkBtn.TabIndex = 3
        Me.DoWorkBtn.Text = "Do Some Background Work"
        Me.DoWorkBtn.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 113)
        Me.Controls.Add(Me.DoWorkBtn)
        Me.Controls.Add(Me.cbExplicit)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents cbExplicit As System.Windows.Forms.CheckBox
    Friend WithEvents DoWorkBtn As System.Windows.Forms.Button

End Class
