''' <summary>
''' The parts other code calls: unit conversion, coordinate arithmetic, the picture snapshot, the
''' sizers, and the rules behind saved blocks and display presets.
''' </summary>
Public Class PartsTests

    ''' <summary>
    ''' At full zoom 2.54 cm (one inch) gives 96 screen points and 300 doc points, so 96 screen
    ''' points map back to 300 doc points; at Twice the screen figure doubles to 192 while doc
    ''' points stay 300, and 96 screen points become 150 doc points. The zoom lives on the shared
    ''' MeasureConverter.Instance, so both converters follow it without being told.
    ''' </summary>
    <Fact> Public Sub ConverterTurnsCentimetresIntoZoomedScreenPointsAndDocPoints()
        Dim converter As MeasureConverter = MeasureConverter.Instance
        converter.ScreenZoom = ZoomEnum.Full
        Dim screen As New CentimetersToScreenPoints, document As New CentimetersToDocPoints
        Assert.Equal({96.0F, 300.0F}, {screen.SourceUnitToTargetUnitX(2.54F), document.SourceUnitToTargetUnitY(2.54F)})
        Assert.Equal(300, converter.ScreenXToDocumentPoints(96))
        converter.ScreenZoom = ZoomEnum.Twice
        Assert.Equal({192.0F, 300.0F}, {screen.SourceUnitToTargetUnitY(2.54F), document.SourceUnitToTargetUnitX(2.54F)})
        Assert.Equal(150, converter.ScreenYToDocumentPoints(96))
        ' Going back from 192 screen points at Twice gives 2.54 cm again, checked to three decimal
        ' places.
        Assert.Equal(2.54F, screen.TargetUnitToSourceUnitX(192), 3)
        Assert.True(screen.ReactToScreenZoom AndAlso Not document.ReactToScreenZoom)
        ' One inch is 100 hundredths of an inch.
        Assert.Equal(100, converter.CentimetersToHundredthOfInch(2.54F))
    End Sub

    <Fact> Public Sub CoordinatesComputeNewValuesAndIntegerDivisionRoundsHalfToEven()
        Dim a As New intCoordinates(7)
        ' 7 + 2 = 9, 7 - 2 = 5, 7 * 2 = 14, and 7 / 2 = 3.5 rounds to the even 4, while 5 / 2 =
        ' 2.5 rounds down to the even 2.
        Assert.Equal({9, 5, 14, 4}, {a.Add(New intCoordinates(2)).value, a.Subtract(New intCoordinates(2)).value, a.Multiply(New intCoordinates(2)).value, a.Divide(New intCoordinates(2)).value})
        Assert.Equal(2, New intCoordinates(5).Divide(New intCoordinates(2)).value)
        ' Each operation returns a new value and leaves a at 7.
        Assert.Equal(7, a.value)
        ' Integer division by zero throws OverflowException, while the single-precision division
        ' below gives positive infinity instead.
        Assert.Throws(Of OverflowException)(Function() a.Divide(New intCoordinates(0)))
        Dim f As New fCoordinates(1.5F)
        ' 1.5 + 0.5 = 2, 1.5 - 0.5 = 1, 1.5 * 0.5 = 0.75 and 1.5 / 0.5 = 3.
        Assert.Equal({2.0F, 1.0F, 0.75F, 3.0F}, {f.Add(New fCoordinates(0.5F)).cast, f.Subtract(New fCoordinates(0.5F)).cast, f.Multiply(New fCoordinates(0.5F)).cast, f.Divide(New fCoordinates(0.5F)).cast})
        Assert.True(Single.IsPositiveInfinity(f.Divide(New fCoordinates(0)).value))
    End Sub

    <Fact> Public Sub SnapshotKeepsDefaultsUntilEachStoreCopiesFromThePicture()
        Using editor As New EnvelopeEditor
            editor.AddImageFromFile(ImageFile(Color.Red, 96, 96))
            Dim picture As MovablePicture = DirectCast(editor.GetMovables.List(0), MovablePicture)
            picture.Rotation = 40
            picture.Position = New Point(12, 34)
            Dim snapshot As New MovableDescription(picture)
            ' Building the snapshot copies nothing: until a Store call runs, each field keeps its
            ' default, so the rotation reads 512 and not the picture's 40.
            Assert.Equal({-1, 512, 2, -1}, {snapshot.m_Location_X, snapshot.m_Rotation, snapshot.m_JointScale, snapshot.m_Z_Order})
            snapshot.StoreRotation()
            snapshot.StoreDirection()
            snapshot.StoreJointScale()
            snapshot.StoreZOrder()
            snapshot.StoreScaleX()
            snapshot.StoreImage()
            snapshot.StoreLocation()
            ' After the Store calls the picture's rotation 40 is copied, and the only element has
            ' z-order 0.
            Assert.Equal({40, -1, 1, 0}, {snapshot.m_Rotation, snapshot.m_Direction, snapshot.m_JointScale, snapshot.m_Z_Order})
            Assert.Equal(25.0F, snapshot.m_ScaleX)
            ' The image is kept by reference, not copied.
            Assert.Same(picture.Source, snapshot.m_OriginalImage)
            ' The stored location is compared with the control's Location, not with the Position
            ' set above.
            Assert.Equal(picture.Location, New Point(snapshot.m_Location_X, snapshot.m_Location_Y))
        End Using
    End Sub

    <Fact> Public Sub SizersDrawADoubleArrowAndTheirMeasure()
        For Each sizer As Control In {New HSizer With {.Size = New Size(200, 40)}, New VSizer With {.Size = New Size(40, 200)}}
            ' Counts bluish pixels (blue above 150, red below 100) in a full drawing of the sizer.
            Dim inked As Func(Of Integer) = Function()
                                                Using drawn As New Bitmap(sizer.Width, sizer.Height)
                                                    sizer.DrawToBitmap(drawn, New Rectangle(Point.Empty, sizer.Size))
                                                    Return Enumerable.Range(0, drawn.Width).SelectMany(Function(x) Enumerable.Range(0, drawn.Height).Select(Function(y) drawn.GetPixel(x, y))).Count(Function(c) c.B > 150 AndAlso c.R < 100)
                                                End Using
                                            End Function
            Dim arrowOnly As Integer = inked()
            Assert.True(arrowOnly > 150)
            ' The sizers are typed as Control here, so their own properties are set by late
            ' binding.
            CallByName(sizer, "MeasureFont", CallType.Set, New Font(FontFamily.GenericSansSerif, 10))
            CallByName(sizer, "Measure", CallType.Set, "23.2 cm")
            ' The measure text, in its default colour, adds more than 20 bluish pixels to the
            ' arrow's count.
            Assert.True(inked() > arrowOnly + 20)
            ' The measure takes its own colour; the arrow stays blue.
            CallByName(sizer, "MeasureColor", CallType.Set, Color.Red)
            ' Once the measure is red, only the arrow's pixels count again, so the total is
            ' exactly the arrow-only figure.
            Assert.Equal(arrowOnly, inked())
        Next
        Using drop As New ZoomDropControl
            ' The zoom drop-down's single combo box starts with no items.
            Assert.Empty(drop.Controls.OfType(Of ComboBox).Single.Items)
        End Using
    End Sub

    ''' <summary>
    ''' The block's type is chosen from the exact runtime type of Data: a string gives Unknown, and
    ''' Nothing gives Empty again even after MakeFooter has set EndAll.
    ''' </summary>
    <Fact> Public Sub BlockTypeFollowsTheExactTypeOfItsData()
        Dim block As New DataBlock
        Assert.Equal(DataBlockType.Empty, block.Type)
        block.Data = New EditorStatus
        Assert.Equal(DataBlockType.EditorStatus, block.Type)
        block.Data = New EnvelopeCentimetric
        Assert.Equal(DataBlockType.Envelope, block.Type)
        block.Data = "text"
        Assert.Equal(DataBlockType.Unknown, block.Type)
        block.MakeFooter()
        Assert.Equal({DataBlockType.EndAll, DataBlockType.EndAll}, {block.Type, New EndDataBlock().Type})
        block.Data = Nothing
        Assert.Equal(DataBlockType.Empty, block.Type)
    End Sub

    <Fact> Public Sub PresetCopiesItsFlagsAndUnknownNamesAreIgnored()
        Using editor As New EnvelopeEditor
            Dim shaper As EnvelopeVectorRender = editor.EnvelopeOnScreenShape
            shaper.Presets = {New FlagPreset("Stamp", FlagCollection.MakeFromList(New List(Of Flag) From {New Flag("ShowStamp", True)}))}
            ' Choosing a preset by name copies its flags into the renderer; an unknown name leaves
            ' the current preset as it is.
            shaper.Preset = "Stamp"
            shaper.Preset = "No such preset"
            Assert.Equal("Stamp", shaper.Preset)
            Assert.True(shaper.Flags.Single.State)
            ' The renderer holds its own copy of the flags, so setting them leaves the preset's
            ' stored state True.
            shaper.Flags = {New Flag("ShowStamp", False)}
            Assert.True(shaper.Presets.Single.PresetFlags.Single.State)
            ' Two flags with the same name are refused with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() shaper.Flags = {New Flag("A", True), New Flag("A", False)})
            ' The presets come back whole through the binary formatter.
            Using stream As New IO.MemoryStream
                Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' A FlagPresetCollection survives a BinaryFormatter round trip and can still be
                ' indexed by preset name and then by flag name.
                formatter.Serialize(stream, FlagPresetCollection.MakeFromList(shaper.Presets.ToList))
                stream.Position = 0
                Assert.True(DirectCast(formatter.Deserialize(stream), FlagPresetCollection)("Stamp")("ShowStamp"))
            End Using
        End Using
    End Sub

End Class
