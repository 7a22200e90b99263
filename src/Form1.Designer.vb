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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InitialiserPièce1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Pièce2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Pièce3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DToolStripMenuItem, Me.InitialiserPièce1ToolStripMenuItem, Me.Pièce2ToolStripMenuItem, Me.Pièce3ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(562, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DToolStripMenuItem
        '
        Me.DToolStripMenuItem.Name = "DToolStripMenuItem"
        Me.DToolStripMenuItem.Size = New System.Drawing.Size(64, 20)
        Me.DToolStripMenuItem.Text = "Voir le 3D"
        '
        'InitialiserPièce1ToolStripMenuItem
        '
        Me.InitialiserPièce1ToolStripMenuItem.Name = "InitialiserPièce1ToolStripMenuItem"
        Me.InitialiserPièce1ToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.InitialiserPièce1ToolStripMenuItem.Text = "Cube"
        '
        'Pièce2ToolStripMenuItem
        '
        Me.Pièce2ToolStripMenuItem.Name = "Pièce2ToolStripMenuItem"
        Me.Pièce2ToolStripMenuItem.Size = New System.Drawing.Size(73, 20)
        Me.Pièce2ToolStripMenuItem.Text = "Axe épaulé"
        '
        'Pièce3ToolStripMenuItem
        '
        Me.Pièce3ToolStripMenuItem.Name = "Pièce3ToolStripMenuItem"
        Me.Pièce3ToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.Pièce3ToolStripMenuItem.Text = "Fourche"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(562, 505)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Lecture de plan"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InitialiserPièce1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Pièce2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Pièce3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
