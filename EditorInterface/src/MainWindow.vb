''' <summary>
''' The program's window: it joins the editor, its sizers and dialogs, the element list, both
''' property grids, the text box for a text block's lines and the zoom.
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' True only while ShowLines fills the text box, so that EditLines ignores the TextChanged
    ''' events this filling raises and does not write the same lines back into the block.
    ''' </summary>
    Private showingLines As Boolean = False
    ''' <summary>
    ''' True only while EditLines passes the box's lines to the block; during that time ShowLines
    ''' returns at once, so the box is not refilled while the user is typing in it.
    ''' </summary>
    Private editingLines As Boolean = False

    ''' <summary>
    ''' The editor is given its sizers and file dialogs, and the explorer is given the editor and
    ''' the element grid. Remake is called only after all of this is joined, and after the envelope
    ''' grid has been handed the starting Envelope.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        EnvelopeEditor1.hSizer = HSizer1
        EnvelopeEditor1.vSizer = VSizer1
        EnvelopeEditor1.EnvelopeOpenDialog = DocumentOpenDialog
        EnvelopeEditor1.EnvelopeSaveDialog = DocumentSaveDialog
        DocumentExplorer1.AssociatedEnvelopeEditor = EnvelopeEditor1
        DocumentExplorer1.AssociatedPropertyGrid = ElementGrid
        EnvelopeGrid.SelectedObject = EnvelopeEditor1.Envelope
        EnvelopeEditor1.Remake()
    End Sub

    ''' <summary>
    ''' The grid keeps the object it was given. So each time the editor raises Rebind, the grid is
    ''' pointed again at whatever Envelope the editor holds now.
    ''' </summary>
    Private Sub EnvelopeRebound() Handles EnvelopeEditor1.Rebind
        EnvelopeGrid.SelectedObject = EnvelopeEditor1.Envelope
    End Sub

#Region "Text block lines"
    ''' <summary>
    ''' Any selection that is not a MovableLabel, including a picture or nothing at all, disables
    ''' the box and empties it. A text block's lines are copied into the box one entry per line.
    ''' </summary>
    Private Sub ShowLines() Handles ElementGrid.SelectedObjectsChanged
        ' The grid is handed the block again for each line typed: the box keeps what is typed.
        If editingLines Then Return
        Dim label As MovableLabel = TryCast(ElementGrid.SelectedObject, MovableLabel)
        showingLines = True
        LinesTextBox.Enabled = label IsNot Nothing
        If label Is Nothing Then
            LinesTextBox.Text = ""
        Else
            LinesTextBox.Lines = label.GetLines.ToArray
        End If
        showingLines = False
    End Sub

    ''' <summary>
    ''' Each change sends the whole content of the box, split into lines, to the selected block.
    ''' Nothing is sent while the box is being filled or when the selection is not a text block.
    ''' </summary>
    Private Sub EditLines() Handles LinesTextBox.TextChanged
        Dim label As MovableLabel = TryCast(ElementGrid.SelectedObject, MovableLabel)
        If Not showingLines AndAlso label IsNot Nothing Then
            editingLines = True
            label.SetLines(New List(Of String)(LinesTextBox.Lines))
            editingLines = False
        End If
    End Sub
#End Region

#Region "File"
    Private Sub menu_New_Click() Handles menu_New.Click
        EnvelopeEditor1.CreateNew()
    End Sub

    Private Sub menu_Open_Click() Handles menu_Open.Click
        EnvelopeEditor1.LoadFile()
    End Sub

    Private Sub menu_Save_Click() Handles menu_Save.Click
        EnvelopeEditor1.SaveFile()
    End Sub

    Private Sub menu_SaveAs_Click() Handles menu_SaveAs.Click
        EnvelopeEditor1.SaveFileAs()
    End Sub

    ''' <summary>
    ''' The chosen printer settings go to the editor, and the document prints, only when the dialog
    ''' returns OK. Cancelling changes nothing and prints nothing.
    ''' </summary>
    Private Sub menu_Print_Click() Handles menu_Print.Click
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            EnvelopeEditor1.PrinterSettingsUpdate(PrintDialog1.PrinterSettings, False, True, False)
            EnvelopeEditor1.Print()
        End If
    End Sub

    Private Sub menu_PrintPreview_Click() Handles menu_PrintPreview.Click
        EnvelopeEditor1.PrintPreview()
    End Sub

    ''' <summary>
    ''' The properties dialog is handed PrintDialog1.PrinterSettings, which are the settings that
    ''' the Print item later passes to the editor.
    ''' </summary>
    Private Sub menu_PrinterProperties_Click() Handles menu_PrinterProperties.Click
        Dim properties As New PrinterPropertiesDialog
        properties.Parent = Me
        properties.Settings = PrintDialog1.PrinterSettings
        properties.ShowDialog()
    End Sub

    Private Sub menu_Exit_Click() Handles menu_Exit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Closing goes ahead only when ConfirmIfTainted returns True. A False result cancels the close
    ''' and leaves the window open.
    ''' </summary>
    Private Sub AskBeforeClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not EnvelopeEditor1.ConfirmIfTainted() Then e.Cancel = True
    End Sub
#End Region

#Region "Edit"
    Private Sub menu_AddImage_Click() Handles menu_AddImage.Click
        If ImageOpenDialog.ShowDialog() = DialogResult.OK Then
            EnvelopeEditor1.AddImageFromFile(ImageOpenDialog.FileName)
        End If
    End Sub

    Private Sub menu_AddText_Click() Handles menu_AddText.Click
        EnvelopeEditor1.AddLabel()
    End Sub

    Private Sub menu_RemoveSelected_Click() Handles menu_RemoveSelected.Click
        EnvelopeEditor1.RemoveSelected()
    End Sub
#End Region

#Region "View"
    ''' <summary>
    ''' The mode is stored first, and then Refresh makes the editor redraw in the new mode at once
    ''' rather than at its next paint.
    ''' </summary>
    Private Sub SetEditingMode(ByVal mode As EnvelopeEditor.EditMode)
        EnvelopeEditor1.EditingMode = mode
        EnvelopeEditor1.Refresh()
    End Sub

    Private Sub menu_HandlingBox_Click() Handles menu_HandlingBox.Click
        SetEditingMode(EnvelopeEditor.EditMode.HandlingBox)
    End Sub

    Private Sub menu_Outline_Click() Handles menu_Outline.Click
        SetEditingMode(EnvelopeEditor.EditMode.Outline)
    End Sub

    Private Sub menu_ViewOrigin_Click() Handles menu_ViewOrigin.Click
        SetEditingMode(EnvelopeEditor.EditMode.ViewOrigin)
    End Sub

    Private Sub menu_StandardDisplay_Click() Handles menu_StandardDisplay.Click
        EnvelopeEditor1.SetSchemaLibero()
    End Sub
#End Region

End Class
