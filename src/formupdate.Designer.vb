<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formupdate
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
        Me.Bupdate = New System.Windows.Forms.Button
        Me.Bcheck = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.infos = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Bupdate
        '
        Me.Bupdate.BackColor = System.Drawing.Color.Lime
        Me.Bupdate.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me.Bupdate.Location = New System.Drawing.Point(3, 192)
        Me.Bupdate.Name = "Bupdate"
        Me.Bupdate.Size = New System.Drawing.Size(234, 99)
        Me.Bupdate.TabIndex = 0
        Me.Bupdate.Text = "UPDATE"
        Me.Bupdate.Visible = False
        '
        'Bcheck
        '
        Me.Bcheck.BackColor = System.Drawing.SystemColors.GrayText
        Me.Bcheck.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me.Bcheck.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Bcheck.Location = New System.Drawing.Point(3, 192)
        Me.Bcheck.Name = "Bcheck"
        Me.Bcheck.Size = New System.Drawing.Size(234, 99)
        Me.Bcheck.TabIndex = 1
        Me.Bcheck.Text = "VERIFIER"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 3)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(234, 20)
        '
        'infos
        '
        Me.infos.Location = New System.Drawing.Point(3, 26)
        Me.infos.Name = "infos"
        Me.infos.Size = New System.Drawing.Size(234, 116)
        Me.infos.Text = "Cliquez sur le bouton vérifier pour vérifier les mises à jour disponibles." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(et en même temps " & _
            "mise à jour rapide des pays, webcams et cartes sat)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.infos.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'formupdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.infos)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Bcheck)
        Me.Controls.Add(Me.Bupdate)
        Me.Name = "formupdate"
        Me.Text = "PocketWind Update"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Bupdate As System.Windows.Forms.Button
    Friend WithEvents Bcheck As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents infos As System.Windows.Forms.Label
End Class
