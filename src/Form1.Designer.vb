<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.OuvertureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FermetureCOM1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PoliceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VisuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DebugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Bgndserveur = New System.ComponentModel.BackgroundWorker
        Me.Txtactivity = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BgdnWorker = New System.ComponentModel.BackgroundWorker
        Me.txtnumport = New System.Windows.Forms.TextBox
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Table1TableAdapter1 = New Emul_API.BD1DataSetTableAdapters.Table1TableAdapter
        Me.BD1DataSet1 = New Emul_API.BD1DataSet
        Me.Table1BindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.VitesseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        CType(Me.BD1DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Table1BindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OuvertureToolStripMenuItem, Me.FermetureCOM1ToolStripMenuItem, Me.PoliceToolStripMenuItem, Me.VitesseToolStripMenuItem, Me.VisuToolStripMenuItem, Me.DebugToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(594, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'OuvertureToolStripMenuItem
        '
        Me.OuvertureToolStripMenuItem.Name = "OuvertureToolStripMenuItem"
        Me.OuvertureToolStripMenuItem.Size = New System.Drawing.Size(101, 20)
        Me.OuvertureToolStripMenuItem.Text = "Ouverture COM1"
        '
        'FermetureCOM1ToolStripMenuItem
        '
        Me.FermetureCOM1ToolStripMenuItem.Name = "FermetureCOM1ToolStripMenuItem"
        Me.FermetureCOM1ToolStripMenuItem.Size = New System.Drawing.Size(101, 20)
        Me.FermetureCOM1ToolStripMenuItem.Text = "Fermeture COM1"
        '
        'PoliceToolStripMenuItem
        '
        Me.PoliceToolStripMenuItem.Name = "PoliceToolStripMenuItem"
        Me.PoliceToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.PoliceToolStripMenuItem.Text = "Police"
        '
        'VisuToolStripMenuItem
        '
        Me.VisuToolStripMenuItem.Name = "VisuToolStripMenuItem"
        Me.VisuToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.VisuToolStripMenuItem.Text = "Visu"
        '
        'DebugToolStripMenuItem
        '
        Me.DebugToolStripMenuItem.Name = "DebugToolStripMenuItem"
        Me.DebugToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.DebugToolStripMenuItem.Text = "Debug"
        '
        'Bgndserveur
        '
        Me.Bgndserveur.WorkerReportsProgress = True
        Me.Bgndserveur.WorkerSupportsCancellation = True
        '
        'Txtactivity
        '
        Me.Txtactivity.AcceptsReturn = True
        Me.Txtactivity.AcceptsTab = True
        Me.Txtactivity.AllowDrop = True
        Me.Txtactivity.BackColor = System.Drawing.SystemColors.WindowFrame
        Me.Txtactivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Txtactivity.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtactivity.ForeColor = System.Drawing.Color.LimeGreen
        Me.Txtactivity.Location = New System.Drawing.Point(0, 24)
        Me.Txtactivity.Multiline = True
        Me.Txtactivity.Name = "Txtactivity"
        Me.Txtactivity.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Txtactivity.Size = New System.Drawing.Size(594, 343)
        Me.Txtactivity.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 5000
        '
        'txtnumport
        '
        Me.txtnumport.Location = New System.Drawing.Point(516, 4)
        Me.txtnumport.Name = "txtnumport"
        Me.txtnumport.Size = New System.Drawing.Size(66, 20)
        Me.txtnumport.TabIndex = 3
        Me.txtnumport.Text = "502"
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 19200
        '
        'Table1TableAdapter1
        '
        Me.Table1TableAdapter1.ClearBeforeFill = True
        '
        'BD1DataSet1
        '
        Me.BD1DataSet1.DataSetName = "BD1DataSet"
        Me.BD1DataSet1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'Table1BindingSource
        '
        Me.Table1BindingSource.DataMember = "Table1"
        Me.Table1BindingSource.DataSource = Me.BD1DataSet1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 345)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(594, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.Red
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Arial Black", 8.25!, CType((System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle))
        Me.ToolStripStatusLabel1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(84, 17)
        Me.ToolStripStatusLabel1.Text = "COM1 Fermé"
        '
        'VitesseToolStripMenuItem
        '
        Me.VitesseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7})
        Me.VitesseToolStripMenuItem.Name = "VitesseToolStripMenuItem"
        Me.VitesseToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.VitesseToolStripMenuItem.Text = "Vitesse"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem2.Text = "9600"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem3.Text = "19200"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem4.Text = "57600"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem5.Text = "115200"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem6.Text = "128000"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(152, 22)
        Me.ToolStripMenuItem7.Text = "400000"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 367)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.txtnumport)
        Me.Controls.Add(Me.Txtactivity)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Emulation Modbus RS232//COM1//19200//none//8//1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.BD1DataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Table1BindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents Table1TableAdapter1 As Emul_API.BD1DataSetTableAdapters.Table1TableAdapter
    Friend WithEvents BD1DataSet1 As Emul_API.BD1DataSet
    Friend WithEvents Table1BindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Bgndserveur As System.ComponentModel.BackgroundWorker
    Friend WithEvents Txtactivity As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BgdnWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents txtnumport As System.Windows.Forms.TextBox
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents OuvertureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FermetureCOM1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PoliceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents VitesseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem

End Class
