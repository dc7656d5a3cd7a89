Imports EditorInterface

''' <summary>
''' Pictures and text blocks as the editor holds them: adding, the manager's selection and
''' stacking order, removing, and editing by mouse, keys and the property grid.
''' </summary>
Public Class ElementTests

    ''' <summary>
    ''' The manager's list of elements in stacking order: index 0 is the back-most element, and its
    ''' GetZOrder matches its index.
    ''' </summary>
    Private Shared Function Elements(ByVal window As Form) As List(Of IMovable)
        Return EditorOf(window).GetMovables.List
    End Function

    ''' <summary>
    ''' Clicks an item of the element's context menu.
    ''' </summary>
    Private Shared Sub ClickContext(ByVal element As Control, ByVal item As String)
        ' The menu item is looked up by its field name on the element and clicked. DoEvents lets
        ' the messages that the click queues run before the test asserts anything.
        FieldOf(Of ToolStripMenuItem)(element, item).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The explorer's rows as strings, one for each element, in the same order as the manager's
    ''' list.
    ''' </summary>
    Private Shared Function Rows(ByVal window As Form) As String()
        Return Find(Of DocumentExplorer)(window, "DocumentExplorer1").Items.Cast(Of String).ToArray
    End Function

    ''' <summary>
    ''' Worked numbers: 384 px at 96 dpi is 4 in, and 25 % of that is 1 in, which is 300 document
    ''' points (GridSizes shows 2.54 cm → 300). So the result is 300 × 150, named "Image n: "
    ''' followed by the file name.
    ''' </summary>
    <Fact> Public Sub AddImageMenuAddsAQuarterScalePicture()
        Using window As MainWindow = ShownWindow()
            Dim file As String = ImageFile(Color.Red, 384, 192)
            FieldOf(Of OpenFileDialog)(window, "ImageOpenDialog").FileName = file
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_AddImage")
            End Using
            Dim picture As MovablePicture = DirectCast(Elements(window).Single, MovablePicture)
            Assert.Equal("Image 1: " & IO.Path.GetFileName(file), picture.Nome)
            Assert.Equal({300, 150}, {picture.LarghezzaPt, picture.AltezzaPt})
            Assert.Equal(25.0F, picture.ScalaOrizzontale)
            Assert.Same(EditorOf(window), picture.Parent)
            Assert.Equal({picture.Nome}, Rows(window))
            ' A JPEG that reports no resolution is measured at the screen's 96 dpi.
            Dim jpeg As String = ImageFile(Color.Red, 384, 192, Imaging.ImageFormat.Jpeg)
            FieldOf(Of OpenFileDialog)(window, "ImageOpenDialog").FileName = jpeg
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_AddImage")
            End Using
            Dim second As MovablePicture = DirectCast(Elements(window)(1), MovablePicture)
            Assert.Equal("Image 2: picture.jpeg", second.Nome)
            Assert.Equal({300, 150}, {second.LarghezzaPt, second.AltezzaPt})
        End Using
    End Sub

    ''' <summary>
    ''' Each failing file produces exactly one message, in call order. The list stays empty, so a
    ''' failed load leaves no half-made picture behind.
    ''' </summary>
    <Fact> Public Sub MissingFileAndNonImageEachShowTheirMessageAndAddNothing()
        Using window As MainWindow = ShownWindow()
            Dim notAnImage As String = IO.Path.GetTempFileName()
            IO.File.WriteAllText(notAnImage, "no picture here")
            Using answer As New DialogAnswer(DialogResult.OK)
                EditorOf(window).AddImageFromFile(IO.Path.Combine(IO.Path.GetTempPath(), "missing-" & Guid.NewGuid.ToString("N") & ".png"))
                EditorOf(window).AddImageFromFile(notAnImage)
                Assert.Equal({"Error opening file:  cannot access specified file", "Error opening file:  unknown file format or invalid pixel depth"}, answer.Messages)
            End Using
            Assert.Empty(Elements(window))
        End Using
    End Sub

    ''' <summary>
    ''' Blocks are numbered in the order they are added. A new block holds the single line "Add
    ''' Text" and starts at the document's origin.
    ''' </summary>
    <Fact> Public Sub AddTextMenuAddsANumberedBlockShowingAddText()
        Using window As MainWindow = ShownWindow()
            ClickMenu(window, "menu_AddText")
            ClickMenu(window, "menu_AddText")
            Dim label As MovableLabel = DirectCast(Elements(window)(1), MovableLabel)
            Assert.Equal({"Text block 1", "Text block 2"}, Rows(window))
            Assert.Equal({"Add Text"}, label.GetLines)
            ' Eight letters of a 1 cm font: the block is as wide as the text it shows.
            Assert.InRange(label.LarghezzaCm, 3.5F, 6.0F)
            Assert.Equal(New Point(0, 0), label.Position)
            Assert.True(label.Width > 0 AndAlso label.Height > 0)
            Using drawn As New Bitmap(EditorOf(window).Width, EditorOf(window).Height)
                Using g As Graphics = Graphics.FromImage(drawn)
                    label.DrawOnScreen(g)
                End Using
                ' The block is drawn onto a fresh, fully transparent bitmap. At least one pixel
                ' inside the block's screen rectangle must then have non-zero alpha, which proves
                ' the text was actually drawn.
                Assert.Contains(Enumerable.Range(0, label.Width).SelectMany(Function(x) Enumerable.Range(0, label.Height).Select(Function(y) drawn.GetPixel(x, y).A)), Function(a) a > 0)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Choosing a new element raises select and then activate. Choosing the same element again
    ''' raises reselect and activate instead. Choosing Nothing raises only select, and leaves the
    ''' position at -1 and the selection Nothing.
    ''' </summary>
    <Fact> Public Sub ManagerChoosesReChoosesAndClearsTheSelection()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddLabel()
            editor.AddLabel()
            Dim manager As Movables = editor.GetMovables
            Dim events As New List(Of String)
            AddHandler manager.OnSelect, Sub() events.Add("select")
            AddHandler manager.OnReselect, Sub() events.Add("reselect")
            AddHandler manager.OnActivate, Sub(ByRef m As Object) events.Add("activate")
            Dim second As IMovable = manager.List(1)
            manager.Choose(second)
            Assert.Equal(1, manager.GetPosition)
            ' Choosing through the manager also moves the explorer's row selection and the element
            ' grid to the chosen element.
            Assert.Equal(1, Find(Of DocumentExplorer)(window, "DocumentExplorer1").SelectedIndex)
            Assert.Same(second, Find(Of PropertyGrid)(window, "ElementGrid").SelectedObject)
            manager.Choose(second)
            manager.Choose(Nothing)
            Assert.Equal({"select", "activate", "reselect", "activate", "select"}, events)
            Assert.Equal(-1, manager.GetPosition)
            Assert.Null(manager.GetSelection)
        End Using
    End Sub

    ''' <summary>
    ''' MoveToFront and MoveToBack shift an element one place, while BringToFront and SendToBack
    ''' move it to an end. Trace: [a,b,c] with a MoveToFront gives [b,a,c]. Then c MoveToFront
    ''' (already last) and b MoveToBack (already first) change nothing. c SendToBack gives [c,b,a],
    ''' and c BringToFront gives [b,a,c] again.
    ''' </summary>
    <Fact> Public Sub ContextMenuMovesReorderTheListTheRowsAndTheDrawing()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 90, 90))
            editor.AddLabel()
            editor.AddImageFromFile(ImageFile(Color.Blue, 90, 90))
            Dim a As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            Dim b As MovableLabel = DirectCast(Elements(window)(1), MovableLabel)
            Dim c As MovablePicture = DirectCast(Elements(window)(2), MovablePicture)
            ClickContext(a, "menu_MoveToFront")
            Assert.Equal(New IMovable() {b, a, c}, Elements(window))
            Assert.Equal({b.Nome, a.Nome, c.Nome}, Rows(window))
            ClickContext(c, "menu_MoveToFront")
            ClickContext(b, "menu_MoveToBack")
            Assert.Equal(New IMovable() {b, a, c}, Elements(window))
            ClickContext(c, "menu_SendToBack")
            Assert.Equal(New IMovable() {c, b, a}, Elements(window))
            ClickContext(c, "menu_BringToFront")
            ClickContext(b, "menu_MoveToBack")
            Assert.Equal(New IMovable() {b, a, c}, Elements(window))
            Assert.Equal({b.Nome, a.Nome, c.Nome}, Rows(window))
            Assert.Equal({0, 1, 2}, {b.GetZOrder, a.GetZOrder, c.GetZOrder})
            ' The front picture hides the one behind where both lie.
            a.Position = New Point(0, 0)
            c.Position = New Point(0, 0)
            ' RaiseRedraw makes the new positions show before the editor is captured into the
            ' bitmap.
            editor.GetMovables.RaiseRedraw()
            Using drawn As New Bitmap(editor.Width, editor.Height)
                editor.DrawToBitmap(drawn, New Rectangle(0, 0, editor.Width, editor.Height))
                ' The centre of c lies over a as well. Blue winning there shows that the later
                ' element in the list is drawn on top.
                Dim middle As Color = drawn.GetPixel(c.Width \ 2, c.Height \ 2)
                Assert.True(middle.B > middle.R)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Three routes remove an element: the Remove Selected menu item, the Delete key and the
    ''' context menu's Delete. The test checks that each one takes the element out and clears the
    ''' selection.
    ''' </summary>
    <Fact> Public Sub DeleteByMenuKeyAndRemoveSelectedTakeElementsOut()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 90, 90))
            editor.AddLabel()
            editor.AddLabel()
            Dim picture As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            Dim first As MovableLabel = DirectCast(Elements(window)(1), MovableLabel)
            Dim second As MovableLabel = DirectCast(Elements(window)(2), MovableLabel)
            editor.GetMovables.Choose(second)
            ClickMenu(window, "menu_RemoveSelected")
            Assert.Null(editor.GetMovables.GetSelection)
            editor.GetMovables.Choose(first)
            ' A deletion is a change, so closing or New asks first.
            editor.EnvelopeSaveDialog.FileName = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".env")
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_SaveAs")
            End Using
            Press(first, Keys.Delete)
            Assert.Null(editor.GetMovables.GetSelection)
            Using no As New DialogAnswer(DialogResult.No)
                ' With a change pending, answering No makes ConfirmIfTainted return False.
                ' AskBeforeClosing turns that into a cancelled close.
                Assert.False(editor.ConfirmIfTainted())
            End Using
            ClickContext(picture, "menu_Delete")
            Assert.Empty(Elements(window))
            Assert.Empty(Rows(window))
        End Using
    End Sub

    <Fact> Public Sub DisposeChildrenEmptiesListSelectionRowsAndEditor()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 90, 90))
            editor.AddLabel()
            editor.GetMovables.Choose(Elements(window)(1))
            ' DisposeChildren clears the list, the selection, the explorer's rows and the editor's
            ' own child controls all in one call.
            editor.GetMovables.DisposeChildren()
            Assert.Empty(Elements(window))
            Assert.Null(editor.GetMovables.GetSelection)
            Assert.Empty(Rows(window))
            Assert.Empty(editor.Controls)
        End Using
    End Sub

    ''' <summary>
    ''' Hit testing uses each element's drawn shape, not its rectangular control bounds, and when
    ''' shapes overlap the front-most element wins.
    ''' </summary>
    <Fact> Public Sub ClickSelectsTheElementWhoseShapeIsUnderTheCursor()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            ' At full zoom, screen pixels and document positions line up with the converter's
            ' plain factor. This keeps the points tested below inside the elements.
            editor.GetConverter.ScreenZoom = ZoomEnum.Full
            editor.AddImageFromFile(ImageFile(Color.Red, 600, 600))
            editor.AddImageFromFile(ImageFile(Color.Blue, 300, 300))
            Dim back As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            Dim front As MovablePicture = DirectCast(Elements(window)(1), MovablePicture)
            back.Rotation = 45
            back.Position = New Point(0, 0)
            front.Position = New Point(0, 0)
            ' Inside the front picture both shapes are hit; the front one wins.
            Mouse(back, "OnMouseDown", New Point(front.Width \ 2, front.Height \ 2))
            Mouse(back, "OnMouseUp", New Point(front.Width \ 2, front.Height \ 2))
            Assert.Same(front, editor.GetMovables.GetSelection)
            Assert.Equal(1, Find(Of DocumentExplorer)(window, "DocumentExplorer1").SelectedIndex)
            ' The turned picture's centre is only the back one's.
            Dim centre As New Point(back.Width \ 2, back.Height \ 2)
            Assert.Same(back, editor.Get_Target(back.PointToScreen(centre)))
            Mouse(back, "OnMouseDown", centre)
            Mouse(back, "OnMouseUp", centre)
            Assert.Same(back, editor.GetMovables.GetSelection)
            ' The corner of its box lies outside the turned shape: nothing there.
            Assert.Null(editor.Get_Target(back.PointToScreen(New Point(back.Width - 3, 3))))
            editor.AddLabel()
            Dim label As MovableLabel = DirectCast(Elements(window)(2), MovableLabel)
            ' The label is placed away from the two pictures, so only its own rectangle can be
            ' hit. A point 5 px past its right edge hits nothing.
            label.Position = New Point(1500, 1200)
            Assert.Same(label, editor.Get_Target(label.PointToScreen(New Point(label.Width \ 2, label.Height \ 2))))
            Assert.Null(editor.Get_Target(label.PointToScreen(New Point(label.Width + 5, label.Height \ 2))))
        End Using
    End Sub

    <Fact> Public Sub DragMovesAndArrowKeysStepFiveDocPoints()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            Dim converter As MeasureConverter = editor.GetConverter
            converter.ScreenZoom = ZoomEnum.Full
            editor.AddLabel()
            Dim label As MovableLabel = DirectCast(Elements(window)(0), MovableLabel)
            label.Position = New Point(300, 300)
            Dim start As Point = label.Location
            ' The drag moves the cursor by 40 × 20 screen px. The new position is the start
            ' location plus that offset, converted to document points on each axis.
            Mouse(label, "OnMouseDown", New Point(5, 5))
            Cursor.Position = label.PointToScreen(New Point(45, 25))
            Raise(label, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 45, 25, 0))
            Raise(label, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 45, 25, 0))
            Assert.Equal(New Point(converter.ScreenXToDocumentPoints(start.X + 40), converter.ScreenYToDocumentPoints(start.Y + 20)), label.Position)
            Dim moved As Point = label.Position
            ' Right and Left cancel each other, while two Downs and three Ups leave one Up. The
            ' net result is (0, −5), so each key step is 5 document points.
            Press(label, Keys.Right)
            Press(label, Keys.Down)
            Press(label, Keys.Down)
            Press(label, Keys.Left)
            Press(label, Keys.Up)
            Press(label, Keys.Up)
            Press(label, Keys.Up)
            Assert.Equal(New Point(moved.X, moved.Y - 5), label.Position)
        End Using
    End Sub

    ''' <summary>
    ''' Each wheel notch is a delta of 120. So 240 is two notches, or 10°, and each period or comma
    ''' key turns 5° one way or the other. Trace: 10 + 5 = 15, then four commas give 15 − 20 = −5,
    ''' which is stored as 355, so the angle wraps into 0–359.
    ''' </summary>
    <Fact> Public Sub WheelAndCommaPeriodRotateByFiveDegrees()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 120, 60))
            editor.AddLabel()
            For Each element As Control In Elements(window).Cast(Of Control)
                Dim turned As IMovable = DirectCast(element, IMovable)
                Raise(element, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 240))
                Assert.Equal(10, turned.Rotation)
                Press(element, Keys.OemPeriod)
                Assert.Equal(15, turned.Rotation)
                Press(element, Keys.Oemcomma)
                Press(element, Keys.Oemcomma)
                Press(element, Keys.Oemcomma)
                Press(element, Keys.Oemcomma)
                Assert.Equal(355, turned.Rotation)
                ' Turning an element also selects it. The loop checks this for both a picture and
                ' a text block.
                Assert.Same(turned, editor.GetMovables.GetSelection)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' While the middle button is held, the wheel scales instead of turning the picture. Each notch
    ''' adds one to both scales: 360 is three notches, so 25 becomes 28. The 960 px width is 10 in
    ''' at 96 dpi, and 28 % of that is 2.8 in, or 840 points.
    ''' </summary>
    <Fact> Public Sub WheelWithMiddleButtonAndZAKeysResizeAPicture()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 960, 480))
            Dim picture As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            Mouse(picture, "OnMouseDown", New Point(2, 2), MouseButtons.Middle)
            Raise(picture, "OnMouseWheel", New MouseEventArgs(MouseButtons.Middle, 0, 2, 2, 360))
            Mouse(picture, "OnMouseUp", New Point(2, 2), MouseButtons.Middle)
            Assert.Equal({28.0F, 28.0F}, {picture.ScalaOrizzontale, picture.ScalaVerticale})
            Assert.Equal({840, 420}, {picture.LarghezzaPt, picture.AltezzaPt})
            ' Two Z presses and one A press leave ScalaVerticale half a unit above 28.
            Press(picture, Keys.Z)
            Press(picture, Keys.Z)
            Press(picture, Keys.A)
            Assert.Equal(28.5F, picture.ScalaVerticale)
            ' Released, the wheel turns it again.
            Raise(picture, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 2, 2, 120))
            Assert.Equal(5, picture.Rotation)
        End Using
    End Sub

    ''' <summary>
    ''' With proportions kept, setting LarghezzaCm to 5.08 (2 in → 600 pt) also brings the height
    ''' down to 300. With MantieniAspetto off, each size changes on its own. ScalaOrizzontale 25
    ''' gives the 1152 px width as 12 in × 25 % = 3 in = 900 pt, while the height stays at 600.
    ''' </summary>
    <Fact> Public Sub GridSizesKeepProportionsOnlyWhenAsked()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 1152, 576))
            Dim picture As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            picture.LarghezzaCm = 5.08F
            Assert.Equal({600, 300}, {picture.LarghezzaPt, picture.AltezzaPt})
            picture.MantieniAspetto = False
            picture.AltezzaPt = 600
            Assert.Equal({600, 600}, {picture.LarghezzaPt, picture.AltezzaPt})
            picture.ScalaOrizzontale = 25
            Assert.Equal({900, 600}, {picture.LarghezzaPt, picture.AltezzaPt})
            ' Offsets can be given in either unit: 2.54 cm and 150 pt give the position (300,
            ' 150).
            picture.FromLeftCm = 2.54F
            picture.FromTopPt = 150
            Assert.Equal(New Point(300, 150), picture.Position)
        End Using
    End Sub

    ''' <summary>
    ''' The shape is a closed outline of five points, the last repeating the first. Its extents are
    ''' 768 px at 25 % = 600 pt by 300 pt, and they swap at 90°.
    ''' </summary>
    <Fact> Public Sub PictureShapeFollowsScaleAngleAndSense()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 768, 384))
            Dim picture As MovablePicture = DirectCast(Elements(window)(0), MovablePicture)
            picture.Position = New Point(1000, 1000)
            Dim shape As Point() = picture.GetMyShape
            Assert.Equal(5, shape.Length)
            Assert.Equal(shape(0), shape(4))
            Assert.Equal({600, 300}, {shape.Max(Function(p) p.X) - shape.Min(Function(p) p.X), shape.Max(Function(p) p.Y) - shape.Min(Function(p) p.Y)})
            picture.Rotation = 90
            shape = picture.GetMyShape
            Assert.Equal({300, 600}, {shape.Max(Function(p) p.X) - shape.Min(Function(p) p.X), shape.Max(Function(p) p.Y) - shape.Min(Function(p) p.Y)})
            picture.Rotation = 30
            Dim clockwise As Point() = picture.GetMyParallelogram
            ' The same angle traced in the other sense gives a different parallelogram.
            picture.Direction = DirectionEnum.Anticlockwise
            Dim anticlockwise As Point() = picture.GetMyParallelogram
            Assert.NotEqual(clockwise, anticlockwise)
            ' Turned, the surface is the rotated box and its centre stays put.
            Assert.InRange(picture.SurfaceWidth, 668, 671)
            Assert.InRange(picture.Position.X + picture.SurfaceWidth \ 2, 1298, 1302)
        End Using
    End Sub

    ''' <summary>
    ''' An identical second line keeps the width and roughly doubles the height. Worked numbers:
    ''' LineSpacing 1.27 cm is 150 pt and replaces 30 pt, and the initial and final spacings of
    ''' 0.254 cm (30 pt each) bring the total to twoLines + 150.
    ''' </summary>
    <Fact> Public Sub TextBlockSizeFollowsLinesFontAndSpacings()
        Using window As MainWindow = ShownWindow()
            EditorOf(window).AddLabel()
            Dim label As MovableLabel = DirectCast(Elements(window)(0), MovableLabel)
            Dim width As Integer = label.LarghezzaPt, height As Integer = label.AltezzaPt
            label.SetLines(New List(Of String) From {"Add Text", "Add Text"})
            Assert.Equal(width, label.LarghezzaPt)
            Dim twoLines As Integer = label.AltezzaPt
            Assert.True(twoLines > height * 1.5)
            label.LineSpacing = 1.27F
            Assert.Equal(twoLines + 150 - 30, label.AltezzaPt)
            label.InitialLineSpacing = 0.254F
            label.FinalLineSpacing = 0.254F
            Assert.Equal(twoLines + 150 - 30 + 30 + 30 - 30, label.AltezzaPt)
            ' A 20 mm font roughly doubles the width that the default text has.
            label.FontFace = New Font(FontFamily.GenericSansSerif, 20, FontStyle.Regular, GraphicsUnit.Millimeter)
            Assert.InRange(label.LarghezzaPt, 2 * width - 20, 2 * width + 20)
            ' A 300-point font is not taken as given: the font size stays at 20 afterwards.
            label.FontFace = New Font(FontFamily.GenericSansSerif, 300, FontStyle.Regular, GraphicsUnit.Point)
            Assert.Equal(20.0F, label.FontFace.Size)
        End Using
    End Sub

    <Fact> Public Sub ElementsKeepTheirDocumentSizeWhenTheZoomChanges()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 600, 300))
            editor.AddLabel()
            editor.GetConverter.ScreenZoom = ZoomEnum.Full
            ' Document sizes and offsets are recorded before the zoom changes. The screen widths
            ' are recorded so they can be compared after it.
            Dim before As Integer() = Elements(window).SelectMany(Function(m) {m.LarghezzaPt, m.AltezzaPt, m.FromLeftPt}).ToArray
            Dim screenWidths As Integer() = Elements(window).Select(Function(m) DirectCast(m, Control).Width).ToArray
            editor.GetConverter.ScreenZoom = ZoomEnum.Twice
            Assert.Equal(before, Elements(window).SelectMany(Function(m) {m.LarghezzaPt, m.AltezzaPt, m.FromLeftPt}))
            Dim doubled As Integer() = Elements(window).Select(Function(m) DirectCast(m, Control).Width).ToArray
            For i As Integer = 0 To 1
                ' Twice the zoom gives twice the screen width. The ±2 px allows for rounding in
                ' each conversion.
                Assert.InRange(doubled(i), 2 * screenWidths(i) - 2, 2 * screenWidths(i) + 2)
            Next
            ' A picture not yet given its image lets the zoom pass.
            Using empty As New MovablePicture
                editor.GetConverter.ScreenZoom = ZoomEnum.Half
            End Using
        End Using
    End Sub

End Class
