<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmUpdater
    Inherits System.Windows.Forms.Form

    'Form overrider dispose for at rense komponentlisten.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Kræves af Windows-formulardesigneren
    Private components As System.ComponentModel.IContainer

    'Bemærk! Den følgende procedure er påkrævet af Windows-formularens designer.
    'Kan ændres i Windows-formularens designer.  
    'Rediger den ikke i kodeeditoren.
    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdater))
    Me.lblInfo = New System.Windows.Forms.Label()
    Me.butUpdateProgram = New System.Windows.Forms.Button()
    Me.butUpdateDatabase = New System.Windows.Forms.Button()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'lblInfo
    '
    Me.lblInfo.AutoSize = True
    Me.lblInfo.ForeColor = System.Drawing.Color.Black
    Me.lblInfo.Location = New System.Drawing.Point(12, 138)
    Me.lblInfo.Name = "lblInfo"
    Me.lblInfo.Size = New System.Drawing.Size(39, 13)
    Me.lblInfo.TabIndex = 0
    Me.lblInfo.Text = "Label1"
    '
    'butUpdateProgram
    '
    Me.butUpdateProgram.Location = New System.Drawing.Point(12, 162)
    Me.butUpdateProgram.Name = "butUpdateProgram"
    Me.butUpdateProgram.Size = New System.Drawing.Size(106, 23)
    Me.butUpdateProgram.TabIndex = 1
    Me.butUpdateProgram.Text = "Start opdatering"
    Me.butUpdateProgram.UseVisualStyleBackColor = True
    '
    'butUpdateDatabase
    '
    Me.butUpdateDatabase.Location = New System.Drawing.Point(124, 162)
    Me.butUpdateDatabase.Name = "butUpdateDatabase"
    Me.butUpdateDatabase.Size = New System.Drawing.Size(106, 23)
    Me.butUpdateDatabase.TabIndex = 2
    Me.butUpdateDatabase.Text = "Start import"
    Me.butUpdateDatabase.UseVisualStyleBackColor = True
    '
    'PictureBox1
    '
    Me.PictureBox1.Image = Global.SkyttecenteretUpdater.My.Resources.Resources.header1
    Me.PictureBox1.Location = New System.Drawing.Point(1, 0)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(493, 126)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.PictureBox1.TabIndex = 6
    Me.PictureBox1.TabStop = False
    '
    'frmUpdater
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(494, 192)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.butUpdateDatabase)
    Me.Controls.Add(Me.butUpdateProgram)
    Me.Controls.Add(Me.lblInfo)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmUpdater"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Skyttecenteret updater"
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub

    Friend WithEvents lblInfo As Label
    Friend WithEvents butUpdateProgram As Button
    Friend WithEvents butUpdateDatabase As Button
    Friend WithEvents PictureBox1 As PictureBox
End Class
