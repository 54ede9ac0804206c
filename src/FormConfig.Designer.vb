<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfig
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
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConfig))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuAnnuler = New System.Windows.Forms.MenuItem
        Me.MenuValider = New System.Windows.Forms.MenuItem
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lclavier = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.KB2 = New System.Windows.Forms.RadioButton
        Me.KB1 = New System.Windows.Forms.RadioButton
        Me.cleaning = New System.Windows.Forms.CheckBox
        Me.sons = New System.Windows.Forms.CheckBox
        Me.vibreur = New System.Windows.Forms.CheckBox
        Me.lunittemp = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.T2 = New System.Windows.Forms.RadioButton
        Me.T1 = New System.Windows.Forms.RadioButton
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.W3 = New System.Windows.Forms.RadioButton
        Me.W2 = New System.Windows.Forms.RadioButton
        Me.W1 = New System.Windows.Forms.RadioButton
        Me.Lunitvent = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TAutoDcnx = New System.Windows.Forms.CheckBox
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.o30 = New System.Windows.Forms.RadioButton
        Me.o45 = New System.Windows.Forms.RadioButton
        Me.o120 = New System.Windows.Forms.RadioButton
        Me.o60 = New System.Windows.Forms.RadioButton
        Me.lobsol = New System.Windows.Forms.Label
        Me.TDoubleClick = New System.Windows.Forms.CheckBox
        Me.TAutoCnx = New System.Windows.Forms.CheckBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GPSK5 = New System.Windows.Forms.RadioButton
        Me.GPSK10 = New System.Windows.Forms.RadioButton
        Me.GPSK15 = New System.Windows.Forms.RadioButton
        Me.GPSK20 = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.lrouge = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.SRV1 = New System.Windows.Forms.RadioButton
        Me.SRV2 = New System.Windows.Forms.RadioButton
        Me.SRV3 = New System.Windows.Forms.RadioButton
        Me.SRV4 = New System.Windows.Forms.RadioButton
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.GPST2 = New System.Windows.Forms.RadioButton
        Me.GPST3 = New System.Windows.Forms.RadioButton
        Me.GPST4 = New System.Windows.Forms.RadioButton
        Me.GPST5 = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuAnnuler)
        Me.mainMenu1.MenuItems.Add(Me.MenuValider)
        '
        'MenuAnnuler
        '
        Me.MenuAnnuler.Text = "Annuler"
        '
        'MenuValider
        '
        Me.MenuValider.Text = "VALIDER"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 268)
        Me.TabControl1.TabIndex = 19
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lclavier)
        Me.TabPage1.Controls.Add(Me.Panel5)
        Me.TabPage1.Controls.Add(Me.cleaning)
        Me.TabPage1.Controls.Add(Me.sons)
        Me.TabPage1.Controls.Add(Me.vibreur)
        Me.TabPage1.Controls.Add(Me.lunittemp)
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.Lunitvent)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 243)
        Me.TabPage1.Text = "Paramètres"
        '
        'lclavier
        '
        Me.lclavier.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lclavier.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.lclavier.Location = New System.Drawing.Point(6, 172)
        Me.lclavier.Name = "lclavier"
        Me.lclavier.Size = New System.Drawing.Size(190, 20)
        Me.lclavier.Text = "Disposition du clavier"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.KB2)
        Me.Panel5.Controls.Add(Me.KB1)
        Me.Panel5.Location = New System.Drawing.Point(3, 192)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(230, 40)
        '
        'KB2
        '
        Me.KB2.Location = New System.Drawing.Point(123, 10)
        Me.KB2.Name = "KB2"
        Me.KB2.Size = New System.Drawing.Size(100, 20)
        Me.KB2.TabIndex = 1
        Me.KB2.Text = "QWERTY"
        '
        'KB1
        '
        Me.KB1.Location = New System.Drawing.Point(6, 9)
        Me.KB1.Name = "KB1"
        Me.KB1.Size = New System.Drawing.Size(111, 20)
        Me.KB1.TabIndex = 0
        Me.KB1.Text = "AZERTY"
        '
        'cleaning
        '
        Me.cleaning.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cleaning.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.cleaning.Location = New System.Drawing.Point(3, 137)
        Me.cleaning.Name = "cleaning"
        Me.cleaning.Size = New System.Drawing.Size(209, 20)
        Me.cleaning.TabIndex = 12
        Me.cleaning.Text = "Nettoyage en sortie"
        '
        'sons
        '
        Me.sons.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.sons.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.sons.Location = New System.Drawing.Point(123, 111)
        Me.sons.Name = "sons"
        Me.sons.Size = New System.Drawing.Size(110, 20)
        Me.sons.TabIndex = 10
        Me.sons.Text = "Sons actifs"
        '
        'vibreur
        '
        Me.vibreur.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.vibreur.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.vibreur.Location = New System.Drawing.Point(3, 111)
        Me.vibreur.Name = "vibreur"
        Me.vibreur.Size = New System.Drawing.Size(122, 20)
        Me.vibreur.TabIndex = 9
        Me.vibreur.Text = "Vibreur actif"
        '
        'lunittemp
        '
        Me.lunittemp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lunittemp.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.lunittemp.Location = New System.Drawing.Point(123, 4)
        Me.lunittemp.Name = "lunittemp"
        Me.lunittemp.Size = New System.Drawing.Size(110, 20)
        Me.lunittemp.Text = "Unités Temp."
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.T2)
        Me.Panel3.Controls.Add(Me.T1)
        Me.Panel3.Location = New System.Drawing.Point(123, 18)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(103, 64)
        '
        'T2
        '
        Me.T2.Location = New System.Drawing.Point(6, 31)
        Me.T2.Name = "T2"
        Me.T2.Size = New System.Drawing.Size(81, 20)
        Me.T2.TabIndex = 1
        Me.T2.Text = "Farenheit"
        '
        'T1
        '
        Me.T1.Location = New System.Drawing.Point(6, 9)
        Me.T1.Name = "T1"
        Me.T1.Size = New System.Drawing.Size(81, 20)
        Me.T1.TabIndex = 0
        Me.T1.Text = "Celsius"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.W3)
        Me.Panel2.Controls.Add(Me.W2)
        Me.Panel2.Controls.Add(Me.W1)
        Me.Panel2.Location = New System.Drawing.Point(6, 18)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(103, 86)
        '
        'W3
        '
        Me.W3.Location = New System.Drawing.Point(6, 57)
        Me.W3.Name = "W3"
        Me.W3.Size = New System.Drawing.Size(81, 20)
        Me.W3.TabIndex = 2
        Me.W3.Text = "MPH"
        '
        'W2
        '
        Me.W2.Location = New System.Drawing.Point(6, 31)
        Me.W2.Name = "W2"
        Me.W2.Size = New System.Drawing.Size(81, 20)
        Me.W2.TabIndex = 1
        Me.W2.Text = "Km/h"
        '
        'W1
        '
        Me.W1.Location = New System.Drawing.Point(6, 9)
        Me.W1.Name = "W1"
        Me.W1.Size = New System.Drawing.Size(81, 20)
        Me.W1.TabIndex = 0
        Me.W1.Text = "Noeuds"
        '
        'Lunitvent
        '
        Me.Lunitvent.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Lunitvent.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Lunitvent.Location = New System.Drawing.Point(6, 4)
        Me.Lunitvent.Name = "Lunitvent"
        Me.Lunitvent.Size = New System.Drawing.Size(111, 20)
        Me.Lunitvent.Text = "Unités Vent"
        '
        'TabPage2
        '
        Me.TabPage2.AutoScroll = True
        Me.TabPage2.Controls.Add(Me.TAutoDcnx)
        Me.TabPage2.Controls.Add(Me.Panel7)
        Me.TabPage2.Controls.Add(Me.lobsol)
        Me.TabPage2.Controls.Add(Me.TDoubleClick)
        Me.TabPage2.Controls.Add(Me.TAutoCnx)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(232, 241)
        Me.TabPage2.Text = "Internet"
        '
        'TAutoDcnx
        '
        Me.TAutoDcnx.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TAutoDcnx.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.TAutoDcnx.Location = New System.Drawing.Point(9, 119)
        Me.TAutoDcnx.Name = "TAutoDcnx"
        Me.TAutoDcnx.Size = New System.Drawing.Size(209, 21)
        Me.TAutoDcnx.TabIndex = 13
        Me.TAutoDcnx.Text = "Déconnexion automatique"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.o30)
        Me.Panel7.Controls.Add(Me.o45)
        Me.Panel7.Controls.Add(Me.o120)
        Me.Panel7.Controls.Add(Me.o60)
        Me.Panel7.Location = New System.Drawing.Point(12, 58)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(215, 46)
        '
        'o30
        '
        Me.o30.Location = New System.Drawing.Point(3, 3)
        Me.o30.Name = "o30"
        Me.o30.Size = New System.Drawing.Size(97, 20)
        Me.o30.TabIndex = 8
        Me.o30.Text = "30 minutes"
        '
        'o45
        '
        Me.o45.Location = New System.Drawing.Point(3, 23)
        Me.o45.Name = "o45"
        Me.o45.Size = New System.Drawing.Size(97, 20)
        Me.o45.TabIndex = 14
        Me.o45.Text = "45 minutes"
        '
        'o120
        '
        Me.o120.Location = New System.Drawing.Point(112, 23)
        Me.o120.Name = "o120"
        Me.o120.Size = New System.Drawing.Size(97, 20)
        Me.o120.TabIndex = 28
        Me.o120.Text = "120 minutes"
        '
        'o60
        '
        Me.o60.Location = New System.Drawing.Point(112, 3)
        Me.o60.Name = "o60"
        Me.o60.Size = New System.Drawing.Size(97, 20)
        Me.o60.TabIndex = 27
        Me.o60.Text = "60 minutes"
        '
        'lobsol
        '
        Me.lobsol.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lobsol.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.lobsol.Location = New System.Drawing.Point(12, 36)
        Me.lobsol.Name = "lobsol"
        Me.lobsol.Size = New System.Drawing.Size(206, 19)
        Me.lobsol.Text = "Obsolescence des données"
        '
        'TDoubleClick
        '
        Me.TDoubleClick.Enabled = False
        Me.TDoubleClick.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TDoubleClick.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.TDoubleClick.Location = New System.Drawing.Point(9, 146)
        Me.TDoubleClick.Name = "TDoubleClick"
        Me.TDoubleClick.Size = New System.Drawing.Size(209, 21)
        Me.TDoubleClick.TabIndex = 7
        Me.TDoubleClick.Text = "Double-Click actif"
        '
        'TAutoCnx
        '
        Me.TAutoCnx.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TAutoCnx.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.TAutoCnx.Location = New System.Drawing.Point(6, 3)
        Me.TAutoCnx.Name = "TAutoCnx"
        Me.TAutoCnx.Size = New System.Drawing.Size(212, 20)
        Me.TAutoCnx.TabIndex = 0
        Me.TAutoCnx.Text = "Connexion automatique"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Panel1)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.lrouge)
        Me.TabPage3.Controls.Add(Me.Panel6)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.Panel4)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Location = New System.Drawing.Point(0, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(232, 241)
        Me.TabPage3.Text = "Hardware"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GPSK5)
        Me.Panel1.Controls.Add(Me.GPSK10)
        Me.Panel1.Controls.Add(Me.GPSK15)
        Me.Panel1.Controls.Add(Me.GPSK20)
        Me.Panel1.Location = New System.Drawing.Point(142, 20)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(90, 85)
        '
        'GPSK5
        '
        Me.GPSK5.Location = New System.Drawing.Point(3, 3)
        Me.GPSK5.Name = "GPSK5"
        Me.GPSK5.Size = New System.Drawing.Size(87, 20)
        Me.GPSK5.TabIndex = 20
        Me.GPSK5.Text = "5 km"
        '
        'GPSK10
        '
        Me.GPSK10.Location = New System.Drawing.Point(3, 23)
        Me.GPSK10.Name = "GPSK10"
        Me.GPSK10.Size = New System.Drawing.Size(87, 20)
        Me.GPSK10.TabIndex = 21
        Me.GPSK10.Text = "10 km"
        '
        'GPSK15
        '
        Me.GPSK15.Location = New System.Drawing.Point(3, 43)
        Me.GPSK15.Name = "GPSK15"
        Me.GPSK15.Size = New System.Drawing.Size(73, 20)
        Me.GPSK15.TabIndex = 22
        Me.GPSK15.Text = "15 km"
        '
        'GPSK20
        '
        Me.GPSK20.Location = New System.Drawing.Point(3, 63)
        Me.GPSK20.Name = "GPSK20"
        Me.GPSK20.Size = New System.Drawing.Size(73, 20)
        Me.GPSK20.TabIndex = 24
        Me.GPSK20.Text = "20 km"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label1.Location = New System.Drawing.Point(142, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 19)
        Me.Label1.Text = "GPS delta"
        '
        'lrouge
        '
        Me.lrouge.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lrouge.ForeColor = System.Drawing.Color.Red
        Me.lrouge.Location = New System.Drawing.Point(8, 192)
        Me.lrouge.Name = "lrouge"
        Me.lrouge.Size = New System.Drawing.Size(225, 33)
        Me.lrouge.Text = "Déconseillé de modifier sans y avoir été invité (voir le forum de meteo-voile.example)"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.SRV1)
        Me.Panel6.Controls.Add(Me.SRV2)
        Me.Panel6.Controls.Add(Me.SRV3)
        Me.Panel6.Controls.Add(Me.SRV4)
        Me.Panel6.Location = New System.Drawing.Point(8, 136)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(225, 53)
        '
        'SRV1
        '
        Me.SRV1.Location = New System.Drawing.Point(3, 3)
        Me.SRV1.Name = "SRV1"
        Me.SRV1.Size = New System.Drawing.Size(106, 20)
        Me.SRV1.TabIndex = 20
        Me.SRV1.Text = "Serveur N°1"
        '
        'SRV2
        '
        Me.SRV2.Location = New System.Drawing.Point(3, 29)
        Me.SRV2.Name = "SRV2"
        Me.SRV2.Size = New System.Drawing.Size(100, 20)
        Me.SRV2.TabIndex = 21
        Me.SRV2.Text = "Serveur N°2"
        '
        'SRV3
        '
        Me.SRV3.Location = New System.Drawing.Point(109, 3)
        Me.SRV3.Name = "SRV3"
        Me.SRV3.Size = New System.Drawing.Size(97, 20)
        Me.SRV3.TabIndex = 22
        Me.SRV3.Text = "Serveur N°3"
        '
        'SRV4
        '
        Me.SRV4.Location = New System.Drawing.Point(109, 29)
        Me.SRV4.Name = "SRV4"
        Me.SRV4.Size = New System.Drawing.Size(103, 20)
        Me.SRV4.TabIndex = 24
        Me.SRV4.Text = "Serveur N°4"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label10.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label10.Location = New System.Drawing.Point(7, 114)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(206, 19)
        Me.Label10.Text = "Serveur Pocketwind"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.GPST2)
        Me.Panel4.Controls.Add(Me.GPST3)
        Me.Panel4.Controls.Add(Me.GPST4)
        Me.Panel4.Controls.Add(Me.GPST5)
        Me.Panel4.Location = New System.Drawing.Point(7, 20)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(90, 85)
        '
        'GPST2
        '
        Me.GPST2.Location = New System.Drawing.Point(3, 3)
        Me.GPST2.Name = "GPST2"
        Me.GPST2.Size = New System.Drawing.Size(87, 20)
        Me.GPST2.TabIndex = 20
        Me.GPST2.Text = "2 min."
        '
        'GPST3
        '
        Me.GPST3.Location = New System.Drawing.Point(3, 23)
        Me.GPST3.Name = "GPST3"
        Me.GPST3.Size = New System.Drawing.Size(87, 20)
        Me.GPST3.TabIndex = 21
        Me.GPST3.Text = "3 min."
        '
        'GPST4
        '
        Me.GPST4.Location = New System.Drawing.Point(3, 43)
        Me.GPST4.Name = "GPST4"
        Me.GPST4.Size = New System.Drawing.Size(73, 20)
        Me.GPST4.TabIndex = 22
        Me.GPST4.Text = "4 min."
        '
        'GPST5
        '
        Me.GPST5.Location = New System.Drawing.Point(3, 63)
        Me.GPST5.Name = "GPST5"
        Me.GPST5.Size = New System.Drawing.Size(73, 20)
        Me.GPST5.TabIndex = 24
        Me.GPST5.Text = "5 min."
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label5.Location = New System.Drawing.Point(8, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 19)
        Me.Label5.Text = "GPS Timeout"
        '
        'TabPage4
        '
        Me.TabPage4.AutoScroll = True
        Me.TabPage4.Controls.Add(Me.Label23)
        Me.TabPage4.Controls.Add(Me.Label21)
        Me.TabPage4.Controls.Add(Me.Label22)
        Me.TabPage4.Controls.Add(Me.Label14)
        Me.TabPage4.Controls.Add(Me.Label20)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.Label19)
        Me.TabPage4.Controls.Add(Me.Label16)
        Me.TabPage4.Controls.Add(Me.Label17)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.Label15)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.Label2)
        Me.TabPage4.Location = New System.Drawing.Point(0, 0)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(232, 241)
        Me.TabPage4.Text = "Aide"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label23.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label23.Location = New System.Drawing.Point(7, 471)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(213, 18)
        Me.Label23.Text = "Serveur PocketWind"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label21.Location = New System.Drawing.Point(7, 418)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(213, 42)
        Me.Label21.Text = "Lors de la géolocalisation, c'est l'intervalle de distance en Km qui sépare 2 ten" & _
            "tative de localisation."
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label22.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label22.Location = New System.Drawing.Point(7, 400)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(213, 18)
        Me.Label22.Text = "GPS Delta"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label14.Location = New System.Drawing.Point(7, 358)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(213, 42)
        Me.Label14.Text = "Délai en minutes au delà duquel PocketWind considère que le dialogue avec le GPS (" & _
            "interne ou bluetooth) a échoué."
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label20.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label20.Location = New System.Drawing.Point(7, 340)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(213, 18)
        Me.Label20.Text = "GPS TimeOut"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label18.Location = New System.Drawing.Point(7, 298)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(213, 42)
        Me.Label18.Text = "Permet de forcer la mise à jour d'un écran en faisant un double-click MEME si la c" & _
            "onnexion automatique est désactivée."
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label19.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label19.Location = New System.Drawing.Point(7, 280)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(213, 18)
        Me.Label19.Text = "Double-Click actif"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label16.Location = New System.Drawing.Point(7, 234)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(213, 39)
        Me.Label16.Text = "PocketWind coupe la connexion à internet dès qu'il n'en a plus besoin (ne concern" & _
            "e pas le WIFI)"
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label17.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label17.Location = New System.Drawing.Point(7, 216)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(213, 18)
        Me.Label17.Text = "Déconnexion automatique"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label12.Location = New System.Drawing.Point(7, 158)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(213, 58)
        Me.Label12.Text = "Durée au delà de laquelle PocketWind considère les données comme étant obsolètes e" & _
            "t doit essayer de télécharger une mise à jour."
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label15.Location = New System.Drawing.Point(7, 140)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(213, 18)
        Me.Label15.Text = "Obsolescence des données"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label6.Location = New System.Drawing.Point(7, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(213, 44)
        Me.Label6.Text = "PocketWind essaye automatiquement d'établir une connexion à Internet dès qu'il en" & _
            " a besoin (ne concerne pas le WIFI)"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label9.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label9.Location = New System.Drawing.Point(7, 78)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(213, 18)
        Me.Label9.Text = "Connexion automatique"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.Location = New System.Drawing.Point(7, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(213, 56)
        Me.Label4.Text = "En quittant PocketWind, tous les fichier images temporaires sont supprimés, tous " & _
            "les fichiers données datant de plus de 24H sont supprimés."
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label3.Location = New System.Drawing.Point(7, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(213, 18)
        Me.Label3.Text = "Nettoyage en sortie"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.Location = New System.Drawing.Point(7, 489)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(213, 124)
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'FormConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Menu = Me.mainMenu1
        Me.MinimizeBox = False
        Me.Name = "FormConfig"
        Me.Text = "Configuration"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MenuAnnuler As System.Windows.Forms.MenuItem
    Friend WithEvents MenuValider As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents cleaning As System.Windows.Forms.CheckBox
    Friend WithEvents sons As System.Windows.Forms.CheckBox
    Friend WithEvents vibreur As System.Windows.Forms.CheckBox
    Friend WithEvents lunittemp As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents T2 As System.Windows.Forms.RadioButton
    Friend WithEvents T1 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents W3 As System.Windows.Forms.RadioButton
    Friend WithEvents W2 As System.Windows.Forms.RadioButton
    Friend WithEvents W1 As System.Windows.Forms.RadioButton
    Friend WithEvents Lunitvent As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TAutoDcnx As System.Windows.Forms.CheckBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents o30 As System.Windows.Forms.RadioButton
    Friend WithEvents o45 As System.Windows.Forms.RadioButton
    Friend WithEvents o120 As System.Windows.Forms.RadioButton
    Friend WithEvents o60 As System.Windows.Forms.RadioButton
    Friend WithEvents lobsol As System.Windows.Forms.Label
    Friend WithEvents TDoubleClick As System.Windows.Forms.CheckBox
    Friend WithEvents TAutoCnx As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GPSK5 As System.Windows.Forms.RadioButton
    Friend WithEvents GPSK10 As System.Windows.Forms.RadioButton
    Friend WithEvents GPSK15 As System.Windows.Forms.RadioButton
    Friend WithEvents GPSK20 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lrouge As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents SRV1 As System.Windows.Forms.RadioButton
    Friend WithEvents SRV2 As System.Windows.Forms.RadioButton
    Friend WithEvents SRV3 As System.Windows.Forms.RadioButton
    Friend WithEvents SRV4 As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents GPST2 As System.Windows.Forms.RadioButton
    Friend WithEvents GPST3 As System.Windows.Forms.RadioButton
    Friend WithEvents GPST4 As System.Windows.Forms.RadioButton
    Friend WithEvents GPST5 As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lclavier As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents KB1 As System.Windows.Forms.RadioButton
    Friend WithEvents KB2 As System.Windows.Forms.RadioButton
End Class
