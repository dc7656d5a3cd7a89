<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainWindow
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_PrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_PrinterProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_AddImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_AddText = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_RemoveSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_HandlingBox = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Outline = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_ViewOrigin = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_StandardDisplay = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.EditorPanel = New Edit.MouseWheelIgnoringPanel()
        Me.HSizer1 = New Edit.HSizer()
        Me.VSizer1 = New Edit.VSizer()
        Me.EnvelopeEditor1 = New Edit.EnvelopeEditor()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DocumentExplorer1 = New Edit.DocumentExplorer()
        Me.ElementGrid = New System.Windows.Forms.PropertyGrid()
        Me.LinesTextBox = New System.Windows.Forms.TextBox()
        Me.EnvelopeGrid = New System.Windows.Forms.PropertyGrid()
        Me.ZoomControl1 = New Edit.ZoomControl()
        Me.DocumentOpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.DocumentSaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.ImageOpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.EditorPanel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_File, Me.menu_Edit, Me.menu_View})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1000, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'menu_File
        '
        Me.menu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_New, Me.menu_Open, Me.menu_Save, Me.menu_SaveAs, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Print, Me.menu_PrintPreview, Me.menu_PrinterProperties, New System.Windows.Forms.ToolStripSeparator(), Me.menu_Exit})
        Me.menu_File.Name = "menu_File"
        Me.menu_File.Text = "&File"
        Me.menu_New.Name = "menu_New"
        Me.menu_New.Text = "&New"
        Me.menu_Open.Name = "menu_Open"
        Me.menu_Open.Text = "&Open..."
        Me.menu_Save.Name = "menu_Save"
        Me.menu_Save.Text = "&Save"
        Me.menu_SaveAs.Name = "menu_SaveAs"
        Me.menu_SaveAs.Text = "Save &As..."
        Me.menu_Print.Name = "menu_Print"
        Me.menu_Print.Text = "&Print..."
        Me.menu_PrintPreview.Name = "menu_PrintPreview"
        Me.menu_PrintPreview.Text = "Print pre&view"
        Me.menu_PrinterProperties.Name = "menu_PrinterProperties"
        Me.menu_PrinterProperties.Text = "Printer p&roperties"
        Me.menu_Exit.Name = "menu_Exit"
        Me.menu_Exit.Text = "E&xit"
        '
        'menu_Edit
        '
        Me.menu_Edit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_AddImage, Me.menu_AddText, Me.menu_RemoveSelected})
        Me.menu_Edit.Name = "menu_Edit"
        Me.menu_Edit.Text = "&Edit"
        Me.menu_AddImage.Name = "menu_AddImage"
        Me.menu_AddImage.Text = "Add &image..."
        Me.menu_AddText.Name = "menu_AddText"
        Me.menu_AddText.Text = "Add &text"
        Me.menu_RemoveSelected.Name = "menu_RemoveSelected"
        Me.menu_RemoveSelected.Text = "&Remove selected"
        '
        'menu_View
        '
        Me.menu_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_HandlingBox, Me.menu_Outline, Me.menu_ViewOrigin, New System.Windows.Forms.ToolStripSeparator(), Me.menu_StandardDisplay})
        Me.menu_View.Name = "menu_View"
        Me.menu_View.Text = "&View"
        Me.menu_HandlingBox.Name = "menu_HandlingBox"
        Me.menu_HandlingBox.Text = "&Handling box"
        Me.menu_Outline.Name = "menu_Outline"
        Me.menu_Outline.Text = "&Outline"
        Me.menu_ViewOrigin.Name = "menu_ViewOrigin"
        Me.menu_ViewOrigin.Text = "View o&rigin"
        Me.menu_StandardDisplay.Name = "menu_StandardDisplay"
        Me.menu_StandardDisplay.Text = "&Standard display"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Panel1.Controls.Add(Me.EditorPanel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1000, 676)
        Me.SplitContainer1.SplitterDistance = 650
        Me.SplitContainer1.TabIndex = 1
        '
        'EditorPanel
        '
        Me.EditorPanel.AutoScroll = True
        Me.EditorPanel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.EditorPanel.Controls.Add(Me.HSizer1)
        Me.EditorPanel.Controls.Add(Me.VSizer1)
        Me.EditorPanel.Controls.Add(Me.EnvelopeEditor1)
        Me.EditorPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditorPanel.Name = "EditorPanel"
        Me.EditorPanel.TabIndex = 0
        '
        'HSizer1
        '
        Me.HSizer1.Location = New System.Drawing.Point(40, 0)
        Me.HSizer1.MeasureFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.HSizer1.Name = "HSizer1"
        Me.HSizer1.Size = New System.Drawing.Size(219, 40)
        Me.HSizer1.TabIndex = 0
        '
        'VSizer1
        '
        Me.VSizer1.Location = New System.Drawing.Point(0, 40)
        Me.VSizer1.MeasureFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.VSizer1.Name = "VSizer1"
        Me.VSizer1.Size = New System.Drawing.Size(40, 142)
        Me.VSizer1.StringAngle = -90.0!
        Me.VSizer1.TabIndex = 1
        '
        'EnvelopeEditor1
        '
        Me.EnvelopeEditor1.Location = New System.Drawing.Point(40, 40)
        Me.EnvelopeEditor1.Name = "EnvelopeEditor1"
        Me.EnvelopeEditor1.TabIndex = 2
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DocumentExplorer1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ElementGrid, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LinesTextBox, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.EnvelopeGrid, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ZoomControl1, 0, 4)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DocumentExplorer1
        '
        Me.DocumentExplorer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentExplorer1.Name = "DocumentExplorer1"
        Me.DocumentExplorer1.TabIndex = 0
        '
        'ElementGrid
        '
        Me.ElementGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementGrid.Name = "ElementGrid"
        Me.ElementGrid.TabIndex = 1
        '
        'LinesTextBox
        '
        Me.LinesTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinesTextBox.Enabled = False
        Me.LinesTextBox.Multiline = True
        Me.LinesTextBox.Name = "LinesTextBox"
        Me.LinesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LinesTextBox.TabIndex = 2
        '
        'EnvelopeGrid
        '
        Me.EnvelopeGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnvelopeGrid.Name = "EnvelopeGrid"
        Me.EnvelopeGrid.TabIndex = 3
        '
        'ZoomControl1
        '
        Me.ZoomControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZoomControl1.Name = "ZoomControl1"
        Me.ZoomControl1.TabIndex = 4
        '
        'DocumentOpenDialog
        '
        Me.DocumentOpenDialog.Filter = "Envelope documents (*.env)|*.env|All files (*.*)|*.*"
        '
        'DocumentSaveDialog
        '
        Me.DocumentSaveDialog.DefaultExt = "env"
        Me.DocumentSaveDialog.Filter = "Envelope documents (*.env)|*.env|All files (*.*)|*.*"
        '
        'ImageOpenDialog
        '
        Me.ImageOpenDialog.Filter = "Images (*.png;*.jpg;*.jpeg;*.bmp;*.gif)|*.png;*.jpg;*.jpeg;*.bmp;*.gif|All files (*.*)|*.*"
        '
        'MainWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainWindow"
        Me.Text = "Envelope editor"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.EditorPanel.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_PrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_PrinterProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_AddImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_AddText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_RemoveSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_HandlingBox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Outline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_ViewOrigin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_StandardDisplay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents EditorPanel As Edit.MouseWheelIgnoringPanel
    Friend WithEvents HSizer1 As Edit.HSizer
    Friend WithEvents VSizer1 As Edit.VSizer
    Friend WithEvents EnvelopeEditor1 As Edit.EnvelopeEditor
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DocumentExplorer1 As Edit.DocumentExplorer
    Friend WithEvents ElementGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents LinesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EnvelopeGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents ZoomControl1 As Edit.ZoomControl
    Friend WithEvents DocumentOpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DocumentSaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ImageOpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog

End Class
