''' <summary>
''' The envelope model and its drawing, through the editor and the renderers as it joins them.
''' </summary>
Public Class EnvelopeTests

    Private Shared ReadOnly Purple As Color = Color.FromArgb(255, 128, 64, 128)

    ''' <summary>
    ''' An editor at full zoom with the raster render joined to its shaper, as the editor does.
    ''' </summary>
    Private Shared Function Renderer(ByVal editor As EnvelopeEditor) As EnvelopeRasterRender
        ' Zoom is set to full before any image is made, so that centimetre positions turn into the
        ' pixels that At reads. The renderer uses the editor's own shaper, so flags and envelope
        ' changes made through the editor reach it.
        editor.GetConverter.ScreenZoom = ZoomEnum.Full
        Return New EnvelopeRasterRender With {.env_Shaper = editor.EnvelopeOnScreenShape}
    End Function

    ''' <summary>
    ''' The colour of the image at a point given in centimetres from the flap's top-left.
    ''' </summary>
    Private Shared Function At(ByVal image As Image, ByVal xCm As Single, ByVal yCm As Single) As Color
        ' Centimetres are converted to pixel coordinates separately on X and Y, and the pixel is
        ' then read from that spot on the rendered bitmap.
        Dim converter As MeasureConverter = MeasureConverter.Instance
        Return DirectCast(image, Bitmap).GetPixel(converter.CentimetersToScreenPointsX(xCm), converter.CentimetersToScreenPointsY(yCm))
    End Function

    Private Shared Sub SetFlags(ByVal editor As EnvelopeEditor, ParamArray ByVal names As String())
        ' The flag array is replaced as a whole, so each call turns on only the flags it names and
        ' drops any that were set before.
        editor.EnvelopeOnScreenShape.Flags = names.Select(Function(n) New Flag(n, True)).ToArray
    End Sub

    <Fact> Public Sub EditorStartsAtFactoryMeasuresAndItsSizeFollowsTheEnvelope()
        Using editor As New EnvelopeEditor
            Dim envelope As EnvelopeCentimetric = editor.Envelope
            Assert.Equal({23.2F, 10.9F, 21.0F, 4.15F}, {envelope.LarghezzaFronte, envelope.AltezzaFronte, envelope.LarghezzaPatella, envelope.AltezzaPatella})
            ' The total height is the sum of the front and flap heights: 10.9 + 4.15 = 15.05.
            Assert.Equal("15.05", envelope.TotalHeightInCentimeters.ToString)
            Assert.True(envelope.PossiedeMascherina)
            Assert.Same(editor.GetMovables, envelope.GetMovables)
            Dim converter As MeasureConverter = editor.GetConverter
            converter.ScreenZoom = ZoomEnum.Half
            Assert.Equal(converter.CentimetersToScreenPointsX(23.2F), editor.Width)
            ' The editor's height is the front and the flap converted separately and then added,
            ' so a change to AltezzaPatella alone resizes the editor.
            Assert.Equal(converter.CentimetersToScreenPointsY(10.9F) + converter.CentimetersToScreenPointsY(4.15F), editor.Height)
            envelope.AltezzaPatella = 5
            Assert.Equal(converter.CentimetersToScreenPointsY(10.9F) + converter.CentimetersToScreenPointsY(5), editor.Height)
        End Using
    End Sub

    <Fact> Public Sub BackgroundMaskLeavesOnlyThePrintableAreaWhite()
        Using editor As New EnvelopeEditor
            Dim render As EnvelopeRasterRender = Renderer(editor)
            Dim background As Image = render.GetEnvelopeImage
            Assert.Equal(New Size(editor.Width, editor.Height), background.Size)
            ' Points in the printable area come back white. Points at the window, the edges and
            ' the corners come back in the mask colour.
            Assert.Equal(Color.White.ToArgb, At(background, 5, 7).ToArgb)
            Assert.Equal(Color.White.ToArgb, At(background, 11.6F, 1).ToArgb)
            Assert.Equal(Purple, At(background, 16.5F, 11.3F))
            Assert.Equal(Purple, At(background, 11.35F, 11.3F))
            Assert.Equal(Purple, At(background, 0.2F, 10))
            Assert.Equal(Purple, At(background, 10, 14.8F))
            Assert.Equal(Purple, At(background, 0.3F, 0.6F))
            Assert.Equal(Purple, At(background, 22.9F, 0.6F))
            ' Without a window, the window's place prints.
            editor.Envelope.PossiedeMascherina = False
            Assert.Equal(Color.White.ToArgb, At(render.GetEnvelopeImage, 16.5F, 11.3F).ToArgb)
        End Using
    End Sub

    <Fact> Public Sub TransparentBackStaysTransparent()
        Using editor As New EnvelopeEditor
            Dim overlay As Image = Renderer(editor).GetEnvelopeOverlay
            ' Outside the window the overlay has zero alpha. The window spot has alpha 128, and
            ' its green exceeds its red.
            Assert.Equal(0, At(overlay, 5, 7).A)
            Dim window As Color = At(overlay, 16.5F, 11.3F)
            Assert.Equal(128, window.A)
            Assert.True(window.G > window.R)
        End Using
    End Sub

    <Fact> Public Sub StampBottomAndSafeMaskFlagsAddTheirZones()
        Using editor As New EnvelopeEditor
            Dim render As EnvelopeRasterRender = Renderer(editor)
            ' There is one test point for each zone: stamp, bottom, and two for the safe mask.
            ' With no flags set, every point is white, and each flag colours only its own points.
            Dim points As PointF() = {New PointF(20, 6), New PointF(5, 14), New PointF(22.2F, 11.3F), New PointF(16.5F, 14.2F)}
            Dim colours As Func(Of Color()) = Function() points.Select(Function(p) At(render.GetEnvelopeImage, p.X, p.Y)).ToArray
            Assert.All(colours(), Sub(c) Assert.Equal(Color.White.ToArgb, c.ToArgb))
            SetFlags(editor, "ShowStamp")
            Assert.Equal({Purple, Color.White, Color.White, Color.White}.Select(Function(c) c.ToArgb), colours().Select(Function(c) c.ToArgb))
            SetFlags(editor, "ShowBottom")
            Assert.Equal({Color.White, Purple, Color.White, Color.White}.Select(Function(c) c.ToArgb), colours().Select(Function(c) c.ToArgb))
            SetFlags(editor, "SafeMask")
            Assert.Equal({Color.White, Color.White, Purple, Purple}.Select(Function(c) c.ToArgb), colours().Select(Function(c) c.ToArgb))
            ' The stamp is as wide as the X scale makes it when the two scales differ.
            editor.GetConverter.ScreenDpiY = 192
            Dim stamp As Point() = editor.EnvelopeOnScreenShape.GetStampAreaPoints
            editor.GetConverter.ScreenDpiY = 96
            Dim width As Integer = editor.GetConverter.CentimetersToScreenPointsX(editor.Envelope.StampWidth)
            Assert.InRange(stamp(3).X - stamp(0).X, width - 1, width + 1)
        End Using
    End Sub

    <Fact> Public Sub OutlineDrawsEdgeWindowAndFoldAsAsked()
        Using editor As New EnvelopeEditor
            Dim render As EnvelopeRasterRender = Renderer(editor)
            Dim x As Integer = MeasureConverter.Instance.CentimetersToScreenPointsX(16.5F)
            ' The ink function counts pixels with non-zero alpha down one column, and the fold
            ' function counts pixels across the fold row and the row above it. The fold must cover
            ' more than a third of the width.
            Dim ink As Func(Of Image, Integer, Integer) = Function(image, column) Enumerable.Range(0, image.Height).Count(Function(y) DirectCast(image, Bitmap).GetPixel(column, y).A > 0)
            Dim foldY As Integer = MeasureConverter.Instance.CentimetersToScreenPointsY(4.15F)
            Dim fold As Func(Of Image, Integer) = Function(image) Enumerable.Range(0, image.Width).Count(Function(c) DirectCast(image, Bitmap).GetPixel(c, foldY).A > 0 OrElse DirectCast(image, Bitmap).GetPixel(c, foldY - 1).A > 0)
            Dim outline As Image = render.GetEnvelopeOutline
            Dim withWindow As Integer = ink(outline, x)
            Assert.Equal(0, At(outline, 5, 7).A)
            Assert.True(fold(outline) > outline.Width \ 3)
            ' Down the window's middle, its two outlines cross above and below.
            editor.Envelope.PossiedeMascherina = False
            Assert.Equal(withWindow - 4, ink(render.GetEnvelopeOutline, x))
            ' With showDelimiter and showPrimaryOutline both off, neither the window's column nor
            ' the fold row has any ink left.
            render.showDelimiter = False
            render.showPrimaryOutline = False
            Assert.Equal(0, ink(render.GetEnvelopeOutline, x))
            Assert.Equal(0, fold(render.GetEnvelopeOutline))
        End Using
    End Sub

    <Fact> Public Sub OldFilesWithoutVersionHaveAWindow()
        ' A round trip through GetObjectData keeps a false PossiedeMascherina and a
        ' LarghezzaFronte of 30.
        Dim saved As New Runtime.Serialization.SerializationInfo(GetType(EnvelopeCentimetric), New Runtime.Serialization.FormatterConverter)
        Dim factory As New EnvelopeCentimetric
        factory.PossiedeMascherina = False
        factory.LarghezzaFronte = 30
        factory.GetObjectData(saved, Nothing)
        Assert.False(New EnvelopeCentimetric(saved, Nothing).PossiedeMascherina)
        Assert.Equal(30.0F, New EnvelopeCentimetric(saved, Nothing).LarghezzaFronte)
        Dim old As New Runtime.Serialization.SerializationInfo(GetType(EnvelopeCentimetric), New Runtime.Serialization.FormatterConverter)
        For Each entry As Runtime.Serialization.SerializationEntry In saved
            ' Every entry is copied except "Version" and "has_mask". Built from this reduced data,
            ' the envelope reports PossiedeMascherina as True, although the saved value was False.
            If entry.Name <> "Version" AndAlso entry.Name <> "has_mask" Then old.AddValue(entry.Name, entry.Value)
        Next
        Assert.True(New EnvelopeCentimetric(old, Nothing).PossiedeMascherina)
    End Sub

End Class
