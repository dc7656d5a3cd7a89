Imports EditorInterface

''' <summary>
''' The program as its main window joins it: start, New, Save and Open, the envelope grid, the
''' lines box, zoom, view menu and closing.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' At start the editor sits inside a panel that ignores the mouse wheel, and the sizers show
    ''' the default envelope's 23.2 by 15.05 cm at the editor's own width and height. The explorer
    ''' is tied both to the editor and to ElementGrid, and EnvelopeGrid shows the envelope itself.
    ''' </summary>
    <Fact> Public Sub StartJoinsEditorExplorerGridsSizersAndZoom()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Assert.IsType(Of MouseWheelIgnoringPanel)(editor.Parent)
            Assert.Equal("23.2 cm", Find(Of HSizer)(window, "HSizer1").Measure)
            Assert.Equal("15.05 cm", Find(Of VSizer)(window, "VSizer1").Measure)
            Assert.Equal(editor.Width, Find(Of HSizer)(window, "HSizer1").Width)
            Assert.Equal(editor.Height, Find(Of VSizer)(window, "VSizer1").Height)
            Dim explorer As DocumentExplorer = Find(Of DocumentExplorer)(window, "DocumentExplorer1")
            Assert.Same(editor, explorer.AssociatedEnvelopeEditor)
            Assert.Same(Find(Of PropertyGrid)(window, "ElementGrid"), explorer.AssociatedPropertyGrid)
            Assert.Same(editor.Envelope, Find(Of PropertyGrid)(window, "EnvelopeGrid").SelectedObject)
            Assert.NotNull(Find(Of ZoomControl)(window, "ZoomControl1"))
        End Using
    End Sub

    ''' <summary>
    ''' Adding text taints the document, so New first asks; answering No keeps the element.
    ''' Answering Yes drops every element, empties the explorer, creates a new envelope object and
    ''' binds EnvelopeGrid to it.
    ''' </summary>
    <Fact> Public Sub NewAsksFirstThenDropsElementsAndRebindsTheGrid()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Dim first As EnvelopeCentimetric = editor.Envelope
            ClickMenu(window, "menu_AddText")
            Using no As New DialogAnswer(DialogResult.No)
                ClickMenu(window, "menu_New")
                Assert.Equal({"The document has not been saved. Continue without saving?"}, no.Messages)
            End Using
            Assert.Single(editor.GetMovables.List)
            Using yes As New DialogAnswer(DialogResult.Yes)
                ClickMenu(window, "menu_New")
            End Using
            Assert.Empty(editor.GetMovables.List)
            Assert.Empty(Find(Of DocumentExplorer)(window, "DocumentExplorer1").Items)
            Assert.NotSame(first, editor.Envelope)
            Assert.Same(editor.Envelope, Find(Of PropertyGrid)(window, "EnvelopeGrid").SelectedObject)
            ' No DialogAnswer is live here, so this call must return True without showing a
            ' dialog, because the fresh document counts as unchanged.
            Assert.True(editor.ConfirmIfTainted())
        End Using
    End Sub

    ''' <summary>
    ''' CreateNew builds the envelope from a copy of EnvelopeTemplate, not the template object
    ''' itself, and the width sizer follows the new 30 cm front.
    ''' </summary>
    <Fact> Public Sub NewClonesTheTemplate()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Dim template As New EnvelopeCentimetric
            template.LarghezzaFronte = 30
            editor.EnvelopeTemplate = template
            editor.CreateNew()
            Assert.NotSame(template, editor.Envelope)
            Assert.Equal(30.0F, editor.Envelope.LarghezzaFronte)
            Assert.Equal("30 cm", Find(Of HSizer)(window, "HSizer1").Measure)
        End Using
    End Sub

    ''' <summary>
    ''' Saves a picture, a two-line text block, a moved and rotated element, a preset and a margin.
    ''' It then opens the file in a second window and checks that all of them come back in order.
    ''' Further steps cover plain Save, refused files and a failed write.
    ''' </summary>
    <Fact> Public Sub SavedDocumentOpensWithEveryElementItsOrderAndThePreset()
        ' A fresh temporary name keeps runs from colliding.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".env")
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            ' A JPEG carries no resolution when Mono writes it, so the file path without one is
            ' exercised too.
            editor.AddImageFromFile(ImageFile(Color.Red, 300, 150, Imaging.ImageFormat.Jpeg))
            ClickMenu(window, "menu_AddText")
            Dim label As MovableLabel = DirectCast(editor.GetMovables.List(1), MovableLabel)
            editor.GetMovables.Choose(label)
            ' Text set in the lines box reaches the selected label as two lines.
            Find(Of TextBox)(window, "LinesTextBox").Text = "Dear Sir" & vbCrLf & "Main street"
            label.LineSpacing = 0.5
            ' Press raises the label's OnPreviewKeyDown, as a key typed on the focused label
            ' would.
            Press(label, Keys.Right)
            Press(label, Keys.OemPeriod)
            Dim picture As MovablePicture = DirectCast(editor.GetMovables.List(0), MovablePicture)
            picture.Position = New Point(600, 700)
            picture.Rotation = 30
            ClickMenu(window, "menu_StandardDisplay")
            editor.Envelope.MargineSinistro = 1.2F
            ' The dialog's file name is set first, so answering OK saves to that path.
            editor.EnvelopeSaveDialog.FileName = file
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_SaveAs")
            End Using
            Assert.Equal(file, editor.Filename)
            ' Values are captured as strings after the save, so they can be compared with the
            ' reopened elements in one assertion.
            Dim saved As New List(Of String) From {picture.Position.ToString, picture.Rotation.ToString, picture.LarghezzaPt.ToString, picture.AltezzaPt.ToString, label.Position.ToString, label.Rotation.ToString, label.LarghezzaPt.ToString, label.AltezzaPt.ToString}

            Using other As MainWindow = ShownWindow()
                Dim opened As EnvelopeEditor = EditorOf(other)
                opened.EnvelopeOpenDialog.FileName = file
                Using answer As New DialogAnswer(DialogResult.OK)
                    ClickMenu(other, "menu_Open")
                End Using
                Dim elements As List(Of IMovable) = opened.GetMovables.List
                Dim picture2 As MovablePicture = DirectCast(elements(0), MovablePicture)
                Dim label2 As MovableLabel = DirectCast(elements(1), MovableLabel)
                Assert.Equal(saved, New List(Of String) From {picture2.Position.ToString, picture2.Rotation.ToString, picture2.LarghezzaPt.ToString, picture2.AltezzaPt.ToString, label2.Position.ToString, label2.Rotation.ToString, label2.LarghezzaPt.ToString, label2.AltezzaPt.ToString})
                Assert.Equal({"Dear Sir", "Main street"}, label2.GetLines)
                Assert.Equal(label.LineSpacing, label2.LineSpacing)
                ' The explorer lists the element names in the saved order, picture first.
                Assert.Equal({picture.Nome, label.Nome}, Find(Of DocumentExplorer)(other, "DocumentExplorer1").Items.Cast(Of String))
                Assert.Equal("Standard Display", opened.EnvelopeOnScreenShape.Preset)
                Assert.Equal(1.2F, opened.Envelope.MargineSinistro)
                Assert.Same(opened.Envelope, Find(Of PropertyGrid)(other, "EnvelopeGrid").SelectedObject)

                ' Save writes again to the file it opened, asking nothing.
                Press(label2, Keys.Down)
                Using answer As New DialogAnswer(DialogResult.OK)
                    ClickMenu(other, "menu_Save")
                    Assert.Empty(answer.Messages)
                End Using
                Assert.True(opened.ConfirmIfTainted())

                ' A file holding anything but the editor's own blocks, or no document at all, is
                ' refused before anything in it is made: the document stays and the file is let go.
                Using stream As New IO.FileStream(file, IO.FileMode.Create)
                    Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    formatter.Serialize(stream, New List(Of DataBlock) From {New DataBlock With {.Data = New Collections.ArrayList}})
                End Using
                ' Both that file and a plain PNG must be refused with the same message.
                For Each refused As String In {file, ImageFile(Color.Red, 10, 10)}
                    opened.EnvelopeOpenDialog.FileName = refused
                    Using answer As New DialogAnswer(DialogResult.OK)
                        ClickMenu(other, "menu_Open")
                        Assert.Equal("Error opening file:  not a document or damaged", answer.Messages.Last)
                    End Using
                    ' elements is the list read after the first open, and it still holds both
                    ' elements.
                    Assert.Equal(2, elements.Count)
                    ' Opening with FileShare.None succeeds only if the editor has released the
                    ' refused file.
                    Using New IO.FileStream(refused, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
                    End Using
                Next

                ' Where the file's folder has gone, Save says so and the document stays changed.
                Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
                IO.Directory.CreateDirectory(folder)
                opened.EnvelopeSaveDialog.FileName = IO.Path.Combine(folder, "letter.env")
                Using answer As New DialogAnswer(DialogResult.OK)
                    ClickMenu(other, "menu_SaveAs")
                End Using
                IO.Directory.Delete(folder, True)
                ' A key press changes the document, so Save has something to write.
                Press(label2, Keys.Up)
                Using answer As New DialogAnswer(DialogResult.OK)
                    ClickMenu(other, "menu_Save")
                    Assert.Equal({"Error saving file:  cannot write specified file"}, answer.Messages)
                End Using
                ' The failed write leaves the document changed, so ConfirmIfTainted asks and
                ' returns False on No.
                Using no As New DialogAnswer(DialogResult.No)
                    Assert.False(opened.ConfirmIfTainted())
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The property is set through TypeDescriptor, the same path the property grid uses. 46.4 cm is
    ''' twice the default 23.2 cm, so the editor's width doubles, within one pixel for rounding. The
    ''' width sizer follows, and the document counts as changed.
    ''' </summary>
    <Fact> Public Sub EnvelopeGridChangeRedrawsTheEnvelopeAndTheSizers()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Dim grid As PropertyGrid = Find(Of PropertyGrid)(window, "EnvelopeGrid")
            Dim width As Integer = editor.Width
            ComponentModel.TypeDescriptor.GetProperties(grid.SelectedObject)("LarghezzaFronte").SetValue(grid.SelectedObject, 46.4F)
            Assert.InRange(editor.Width, 2 * width - 1, 2 * width + 1)
            Assert.Equal("46.4 cm", Find(Of HSizer)(window, "HSizer1").Measure)
            Assert.Equal(editor.Width, Find(Of HSizer)(window, "HSizer1").Width)
            Using no As New DialogAnswer(DialogResult.No)
                Assert.False(editor.ConfirmIfTainted())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The picture is added first, so explorer index 1 is the label, and SelectChild makes it the
    ''' selection.
    ''' </summary>
    <Fact> Public Sub LinesBoxShowsAndEditsOnlyTheSelectedTextBlock()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Dim box As TextBox = Find(Of TextBox)(window, "LinesTextBox")
            editor.AddImageFromFile(ImageFile(Color.Blue, 90, 90))
            editor.AddLabel()
            Dim explorer As DocumentExplorer = Find(Of DocumentExplorer)(window, "DocumentExplorer1")
            explorer.SelectedIndex = 1
            explorer.SelectChild()
            Assert.True(box.Enabled)
            ' A new label's only line is "Add Text".
            Assert.Equal("Add Text", box.Text)
            Dim label As MovableLabel = DirectCast(editor.GetMovables.List(1), MovableLabel)
            Dim width As Integer = label.LarghezzaPt
            box.Text = "Add Text, and more" & vbCrLf & "Second"
            Assert.Equal({"Add Text, and more", "Second"}, label.GetLines)
            ' A longer first line widens the label's stored width.
            Assert.True(label.LarghezzaPt > width)
            ' Typed key by key at the caret, an Enter ending the first line as Mono's box inserts it.
            box.SelectAll()
            For Each key As Char In "Mario Rossi" & vbLf & "Via Roma 1"
                box.SelectedText = key
            Next
            Assert.Equal({"Mario Rossi", "Via Roma 1"}, box.Lines)
            Assert.Equal({"Mario Rossi", "Via Roma 1"}, label.GetLines)
            ' Choosing the picture disables and empties the box, and choosing the label again
            ' refills it from the label's lines.
            explorer.SelectedIndex = 0
            explorer.SelectChild()
            Assert.False(box.Enabled)
            Assert.Equal("", box.Text)
            explorer.SelectedIndex = 1
            explorer.SelectChild()
            Assert.Equal({"Mario Rossi", "Via Roma 1"}, box.Lines)
        End Using
    End Sub

    ''' <summary>
    ''' The window is not put in a Using block, because the test needs it to stay alive after the
    ''' first Close and expects the second Close to dispose it. DoEvents lets each Close run, and
    ''' answering No cancels the first one.
    ''' </summary>
    <Fact> Public Sub ClosingAChangedDocumentAsksFirst()
        Dim window As MainWindow = ShownWindow()
        EditorOf(window).AddLabel()
        Using no As New DialogAnswer(DialogResult.No)
            window.Close()
            Application.DoEvents()
            Assert.Single(no.Messages)
        End Using
        Assert.False(window.IsDisposed)
        Using yes As New DialogAnswer(DialogResult.Yes)
            window.Close()
            Application.DoEvents()
        End Using
        Assert.True(window.IsDisposed)
    End Sub

    ''' <summary>
    ''' The window's scroll handler is invoked after each Value change, as a drag would raise it. At
    ''' slider value 5 the zoom is Half, so the editor, the picture and the width sizer halve within
    ''' a pixel. Position and LarghezzaPt, kept in doc points, do not change.
    ''' </summary>
    <Fact> Public Sub ZoomSliderRescalesEnvelopeElementsAndSizersOverTenToTwoHundred()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Green, 120, 60))
            Dim picture As MovablePicture = DirectCast(editor.GetMovables.List(0), MovablePicture)
            Dim slider As TrackBar = Find(Of TrackBar)(window, "ResizeTrackBar")
            slider.Value = 10
            Raise(slider, "OnScroll", EventArgs.Empty)
            Dim full As Integer = editor.Width, pictureAtFull As Integer = picture.Width
            Dim place As Point = picture.Position, size As Integer = picture.LarghezzaPt
            slider.Value = 5
            Raise(slider, "OnScroll", EventArgs.Empty)
            Assert.Equal(ZoomEnum.Half, editor.GetConverter.ScreenZoom)
            Assert.InRange(editor.Width, full \ 2 - 1, full \ 2 + 1)
            Assert.InRange(picture.Width, pictureAtFull \ 2 - 1, pictureAtFull \ 2 + 1)
            Assert.Equal(editor.Width, Find(Of HSizer)(window, "HSizer1").Width)
            Assert.Equal(place, picture.Position)
            Assert.Equal(size, picture.LarghezzaPt)
            ' Each zoom has its place, from 10 through Quarter to 200.
            Dim shown As New List(Of String)
            ' The minimum, two steps above it and the maximum show "_10", "Quarter" and "Twice".
            For Each position As Integer In {slider.Minimum, slider.Minimum + 2, slider.Maximum}
                slider.Value = position
                Raise(slider, "OnScroll", EventArgs.Empty)
                shown.Add(Find(Of Label)(window, "SizeLabel").Text)
            Next
            Assert.Equal({"_10", "Quarter", "Twice"}, shown)
        End Using
    End Sub

    <Fact> Public Sub ViewMenuSetsTheEditModeAndTheStandardPreset()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            ClickMenu(window, "menu_Outline")
            Assert.Equal(EnvelopeEditor.EditMode.Outline, editor.EditingMode)
            ClickMenu(window, "menu_ViewOrigin")
            Assert.Equal(EnvelopeEditor.EditMode.ViewOrigin, editor.EditingMode)
            ClickMenu(window, "menu_HandlingBox")
            Assert.Equal(EnvelopeEditor.EditMode.HandlingBox, editor.EditingMode)
            ClickMenu(window, "menu_StandardDisplay")
            Assert.Equal("Standard Display", editor.EnvelopeOnScreenShape.Preset)
            ' The Standard Display preset leaves exactly SafeMask, ShowBottom and ShowStamp off;
            ' the names are sorted so the order of the flags does not matter.
            Assert.Equal({"SafeMask", "ShowBottom", "ShowStamp"}, editor.EnvelopeOnScreenShape.Flags.Where(Function(f) Not f.State).Select(Function(f) f.Name).OrderBy(Function(n) n))
        End Using
    End Sub

End Class
