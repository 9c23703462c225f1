<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectParTable
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cbxtable = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtSelection = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelFiltered = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelSelected = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1.SuspendLayout()
        Me.StatusStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cbxtable
        '
        Me.Cbxtable.FormattingEnabled = True
        Me.Cbxtable.Location = New System.Drawing.Point(33, 59)
        Me.Cbxtable.Name = "Cbxtable"
        Me.Cbxtable.Size = New System.Drawing.Size(226, 21)
        Me.Cbxtable.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(173, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Choisissez la table pour la sélection"
        '
        'BtSelection
        '
        Me.BtSelection.Location = New System.Drawing.Point(38, 171)
        Me.BtSelection.Name = "BtSelection"
        Me.BtSelection.Size = New System.Drawing.Size(100, 30)
        Me.BtSelection.TabIndex = 2
        Me.BtSelection.Text = "Sélection"
        Me.BtSelection.UseVisualStyleBackColor = True
        '
        'BtAnnuler
        '
        Me.BtAnnuler.Location = New System.Drawing.Point(158, 171)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(100, 29)
        Me.BtAnnuler.TabIndex = 3
        Me.BtAnnuler.Text = "Fin, gripper objets"
        Me.BtAnnuler.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelFiltered})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 240)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabelFiltered
        '
        Me.ToolStripStatusLabelFiltered.Name = "ToolStripStatusLabelFiltered"
        Me.ToolStripStatusLabelFiltered.Size = New System.Drawing.Size(154, 17)
        Me.ToolStripStatusLabelFiltered.Text = "ToolStripStatusLabelFiltered"
        '
        'StatusStrip2
        '
        Me.StatusStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelSelected})
        Me.StatusStrip2.Location = New System.Drawing.Point(0, 218)
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.StatusStrip2.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip2.TabIndex = 5
        Me.StatusStrip2.Text = "StatusStrip2"
        '
        'ToolStripStatusLabelSelected
        '
        Me.ToolStripStatusLabelSelected.Name = "ToolStripStatusLabelSelected"
        Me.ToolStripStatusLabelSelected.Size = New System.Drawing.Size(159, 17)
        Me.ToolStripStatusLabelSelected.Text = "ToolStripStatusLabelSelected"
        '
        'FormSelectParTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.StatusStrip2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtSelection)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cbxtable)
        Me.Name = "FormSelectParTable"
        Me.Text = "Sélection par table"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.StatusStrip2.ResumeLayout(False)
        Me.StatusStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cbxtable As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtSelection As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelFiltered As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip2 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelSelected As System.Windows.Forms.ToolStripStatusLabel

End Class
