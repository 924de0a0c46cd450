<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Debug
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
        Me.components = New System.ComponentModel.Container()
        Me.Txtactivity = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BgdnWorker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'Txtactivity
        '
        Me.Txtactivity.AcceptsReturn = True
        Me.Txtactivity.AcceptsTab = True
        Me.Txtactivity.AllowDrop = True
        Me.Txtactivity.BackColor = System.Drawing.SystemColors.WindowFrame
        Me.Txtactivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Txtactivity.ForeColor = System.Drawing.Color.LimeGreen
        Me.Txtactivity.Location = New System.Drawing.Point(0, 0)
        Me.Txtactivity.Multiline = True
        Me.Txtactivity.Name = "Txtactivity"
        Me.Txtactivity.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Txtactivity.Size = New System.Drawing.Size(576, 273)
        Me.Txtactivity.TabIndex = 1
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 5000
        '
        'BgdnWorker
        '
        '
        'Debug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 273)
        Me.Controls.Add(Me.Txtactivity)
        Me.Name = "Debug"
        Me.Text = "Debug"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Txtactivity As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BgdnWorker As System.ComponentModel.BackgroundWorker
End Class
