<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRegister
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ' REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    ' Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    ' Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TextEmail = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextSerial = New System.Windows.Forms.TextBox
        Me.infos = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.SuspendLayout()
        '
        'TextEmail
        '
        Me.TextEmail.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextEmail.Location = New System.Drawing.Point(16, 34)
        Me.TextEmail.Name = "TextEmail"
        Me.TextEmail.Size = New System.Drawing.Size(204, 26)
        Me.TextEmail.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(204, 20)
        Me.Label1.Text = "Votre email / Your email"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 20)
        Me.Label2.Text = "Numéro de série / Serial number"
        '
        'TextSerial
        '
        Me.TextSerial.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextSerial.Location = New System.Drawing.Point(16, 86)
        Me.TextSerial.Name = "TextSerial"
        Me.TextSerial.Size = New System.Drawing.Size(204, 26)
        Me.TextSerial.TabIndex = 3
        '
        'infos
        '
        Me.infos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.infos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.infos.ForeColor = System.Drawing.Color.Fuchsia
        Me.infos.Location = New System.Drawing.Point(16, 160)
        Me.infos.Name = "infos"
        Me.infos.Size = New System.Drawing.Size(204, 29)
        Me.infos.Text = " "
        Me.infos.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.Button1.Location = New System.Drawing.Point(16, 118)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(204, 39)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Enregistrer"
        '
        'FormRegister
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.infos)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextSerial)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextEmail)
        Me.Name = "FormRegister"
        Me.Text = "Enregistrement"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TextEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextSerial As System.Windows.Forms.TextBox
    Friend WithEvents infos As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
End Class
