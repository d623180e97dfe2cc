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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClickToSelectBlockToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClickHereToActivateDragmodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LayersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LayersToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NextLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreviousLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirstLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LastLayerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ClickToSelectBlockToolStripMenuItem, Me.ClickHereToActivateDragmodeToolStripMenuItem, Me.LayersToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(720, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripMenuItem1, Me.CloseToolStripMenuItem, Me.ToolStripMenuItem2})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NewToolStripMenuItem.Text = "New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save as..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(149, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(149, 6)
        '
        'ClickToSelectBlockToolStripMenuItem
        '
        Me.ClickToSelectBlockToolStripMenuItem.Name = "ClickToSelectBlockToolStripMenuItem"
        Me.ClickToSelectBlockToolStripMenuItem.Size = New System.Drawing.Size(124, 20)
        Me.ClickToSelectBlockToolStripMenuItem.Text = "Click to select block"
        '
        'ClickHereToActivateDragmodeToolStripMenuItem
        '
        Me.ClickHereToActivateDragmodeToolStripMenuItem.Name = "ClickHereToActivateDragmodeToolStripMenuItem"
        Me.ClickHereToActivateDragmodeToolStripMenuItem.Size = New System.Drawing.Size(187, 20)
        Me.ClickHereToActivateDragmodeToolStripMenuItem.Text = "Click here to activate dragmode"
        '
        'LayersToolStripMenuItem
        '
        Me.LayersToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddLayerToolStripMenuItem, Me.RemoveLayerToolStripMenuItem, Me.LayersToolStripMenuItem1, Me.ControlToolStripMenuItem})
        Me.LayersToolStripMenuItem.Name = "LayersToolStripMenuItem"
        Me.LayersToolStripMenuItem.Size = New System.Drawing.Size(52, 20)
        Me.LayersToolStripMenuItem.Text = "Layers"
        '
        'AddLayerToolStripMenuItem
        '
        Me.AddLayerToolStripMenuItem.Name = "AddLayerToolStripMenuItem"
        Me.AddLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AddLayerToolStripMenuItem.Text = "Add Layer"
        '
        'RemoveLayerToolStripMenuItem
        '
        Me.RemoveLayerToolStripMenuItem.Name = "RemoveLayerToolStripMenuItem"
        Me.RemoveLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RemoveLayerToolStripMenuItem.Text = "Remove Layer"
        '
        'LayersToolStripMenuItem1
        '
        Me.LayersToolStripMenuItem1.Name = "LayersToolStripMenuItem1"
        Me.LayersToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.LayersToolStripMenuItem1.Text = "Layers"
        '
        'ControlToolStripMenuItem
        '
        Me.ControlToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NextLayerToolStripMenuItem, Me.PreviousLayerToolStripMenuItem, Me.FirstLayerToolStripMenuItem, Me.LastLayerToolStripMenuItem})
        Me.ControlToolStripMenuItem.Name = "ControlToolStripMenuItem"
        Me.ControlToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ControlToolStripMenuItem.Text = "Control"
        '
        'NextLayerToolStripMenuItem
        '
        Me.NextLayerToolStripMenuItem.Name = "NextLayerToolStripMenuItem"
        Me.NextLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NextLayerToolStripMenuItem.Text = "Next Layer"
        '
        'PreviousLayerToolStripMenuItem
        '
        Me.PreviousLayerToolStripMenuItem.Name = "PreviousLayerToolStripMenuItem"
        Me.PreviousLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PreviousLayerToolStripMenuItem.Text = "Previous Layer"
        '
        'FirstLayerToolStripMenuItem
        '
        Me.FirstLayerToolStripMenuItem.Name = "FirstLayerToolStripMenuItem"
        Me.FirstLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FirstLayerToolStripMenuItem.Text = "First Layer"
        '
        'LastLayerToolStripMenuItem
        '
        Me.LastLayerToolStripMenuItem.Name = "LastLayerToolStripMenuItem"
        Me.LastLayerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.LastLayerToolStripMenuItem.Text = "Last Layer"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Text | *.txt"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "Text | *.txt"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(620, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 424)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Minebot Designer V 1.1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClickToSelectBlockToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClickHereToActivateDragmodeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LayersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LayersToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NextLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreviousLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirstLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LastLayerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
