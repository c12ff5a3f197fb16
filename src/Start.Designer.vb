<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Start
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
        Me.MainInfo = New System.Windows.Forms.Label
        Me.Secondary = New System.Windows.Forms.TextBox
        Me.CerrarBtn = New System.Windows.Forms.Button
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.KbInfo = New System.Windows.Forms.Label
        Me.MainProgressBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'MainInfo
        '
        Me.MainInfo.AutoEllipsis = True
        Me.MainInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainInfo.Location = New System.Drawing.Point(18, 11)
        Me.MainInfo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MainInfo.Name = "MainInfo"
        Me.MainInfo.Size = New System.Drawing.Size(604, 22)
        Me.MainInfo.TabIndex = 0
        Me.MainInfo.Text = "MainInfo"
        '
        'Secondary
        '
        Me.Secondary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Secondary.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Secondary.Location = New System.Drawing.Point(32, 98)
        Me.Secondary.Margin = New System.Windows.Forms.Padding(4)
        Me.Secondary.Multiline = True
        Me.Secondary.Name = "Secondary"
        Me.Secondary.ReadOnly = True
        Me.Secondary.Size = New System.Drawing.Size(441, 9)
        Me.Secondary.TabIndex = 0
        Me.Secondary.Text = "Secondary"
        '
        'CerrarBtn
        '
        Me.CerrarBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CerrarBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CerrarBtn.Location = New System.Drawing.Point(364, 71)
        Me.CerrarBtn.Margin = New System.Windows.Forms.Padding(4)
        Me.CerrarBtn.Name = "CerrarBtn"
        Me.CerrarBtn.Size = New System.Drawing.Size(114, 26)
        Me.CerrarBtn.TabIndex = 1
        Me.CerrarBtn.Text = "Cerrar"
        Me.CerrarBtn.UseVisualStyleBackColor = True
        Me.CerrarBtn.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(26, 37)
        Me.ProgressBar.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(452, 18)
        Me.ProgressBar.TabIndex = 2
        '
        'KbInfo
        '
        Me.KbInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KbInfo.Location = New System.Drawing.Point(390, 7)
        Me.KbInfo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.KbInfo.Name = "KbInfo"
        Me.KbInfo.Size = New System.Drawing.Size(88, 25)
        Me.KbInfo.TabIndex = 3
        Me.KbInfo.Text = "..."
        Me.KbInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainProgressBar
        '
        Me.MainProgressBar.Location = New System.Drawing.Point(26, 65)
        Me.MainProgressBar.Margin = New System.Windows.Forms.Padding(4)
        Me.MainProgressBar.Name = "MainProgressBar"
        Me.MainProgressBar.Size = New System.Drawing.Size(452, 18)
        Me.MainProgressBar.TabIndex = 4
        '
        'Start
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.MenuBar
        Me.CancelButton = Me.CerrarBtn
        Me.ClientSize = New System.Drawing.Size(492, 104)
        Me.Controls.Add(Me.MainProgressBar)
        Me.Controls.Add(Me.KbInfo)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.CerrarBtn)
        Me.Controls.Add(Me.Secondary)
        Me.Controls.Add(Me.MainInfo)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Start"
        Me.Text = "Start"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainInfo As System.Windows.Forms.Label
    Friend WithEvents Secondary As System.Windows.Forms.TextBox
    Friend WithEvents CerrarBtn As System.Windows.Forms.Button
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents KbInfo As System.Windows.Forms.Label
    Friend WithEvents MainProgressBar As System.Windows.Forms.ProgressBar
End Class
