Imports System.Drawing.Printing
Imports EditorInterface

''' <summary>
''' Printing through the program's File menu onto the stand-in printer, whose PDF is read back
''' as a picture, and the printer-properties dialog.
''' </summary>
Public Class PrintTests

    Private Shared ReadOnly Folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    ''' <summary>
    ''' The next PDF the printer writes after the given time, turned into a bitmap at 30 dpi,
    ''' one pixel for ten doc points.
    ''' </summary>
    Private Shared Function PrintedPage(ByVal after As DateTime) As Bitmap
        Dim deadline As DateTime = DateTime.Now.AddSeconds(60)
        Do
            Dim written As IO.FileInfo = If(IO.Directory.Exists(Folder), New IO.DirectoryInfo(Folder).GetFiles("*.pdf").Where(Function(f) f.LastWriteTime >= after).FirstOrDefault, Nothing)
            If written IsNot Nothing Then
                Threading.Thread.Sleep(1000)
                Dim png As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
                Process.Start("pdftoppm", String.Format("-r 30 -png -singlefile ""{0}"" ""{1}""", written.FullName, png)).WaitForExit()
                Return New Bitmap(png & ".png")
            End If
            Assert.True(DateTime.Now < deadline, "the printer wrote no PDF")
            Threading.Thread.Sleep(200)
        Loop
    End Function

    <Fact> Public Sub PrintPutsElementsWhereTheDocumentDoesAndKeepsWindowAndMarginsBlank()
        Using window As MainWindow = ShownWindow()
            Dim editor As EnvelopeEditor = EditorOf(window)
            editor.AddImageFromFile(ImageFile(Color.Red, 96, 96))
            Dim picture As MovablePicture = DirectCast(editor.GetMovables.List(0), MovablePicture)
            ' Red over the whole envelope: only the printable part may show it.
            picture.MantieniAspetto = False
            picture.LarghezzaPt = 2740
            picture.AltezzaPt = 1778
            picture.Position = New Point(0, 0)
            editor.AddLabel()
            DirectCast(editor.GetMovables.List(1), MovableLabel).Position = New Point(600, 1000)
            Dim started As DateTime = DateTime.Now.AddSeconds(-1)
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_Print")
                Assert.Single(answer.Messages)
            End Using
            Dim page As Bitmap = PrintedPage(started)

            ' A portrait sheet holds the envelope turned a quarter, centred across it: a doc
            ' point (x, y) lands at (left + height - y, x), ten doc points a pixel.
            Dim paper As PaperSize = New PrinterSettings().DefaultPageSettings.PaperSize
            Dim height As Single = 15.05F / 2.54F * 300
            Dim left As Single = (paper.Width * 3 - height) / 2
            Dim colour As Func(Of Single, Single, Color) = Function(xCm, yCm) page.GetPixel(CInt((left + height - yCm / 2.54F * 300) / 10), CInt(xCm / 2.54F * 300 / 10))
            Dim red As Func(Of Color, Boolean) = Function(c) c.R > 200 AndAlso c.G < 80
            Assert.True(red(colour(5, 8)))
            Assert.True(red(colour(20, 6)))
            Assert.False(red(colour(16.5F, 11.3F)))
            Assert.False(red(colour(0.2F, 10)))
            Assert.False(red(colour(10, 14.85F)))
            Assert.False(red(colour(12, 0.2F)))
            ' The text block's first letter is dark on the red.
            Assert.Contains(Enumerable.Range(0, 30).Select(Function(i) colour(5.1F + i * 0.1F, 9.0F)), Function(c) c.R < 100 AndAlso c.G < 100)
        End Using
    End Sub

    <Fact> Public Sub PrintPreviewShowsThePage()
        Using window As MainWindow = ShownWindow()
            EditorOf(window).AddLabel()
            Using answer As New DialogAnswer(DialogResult.OK)
                ClickMenu(window, "menu_PrintPreview")
                Assert.Single(answer.Messages)
            End Using
        End Using
    End Sub

    <Fact> Public Sub PrinterPropertiesNamesEachMissingInput()
        Dim named As New PrinterSettings
        Dim unnamed As New PrinterSettings With {.PrinterName = ""}
        Using answer As New DialogAnswer(DialogResult.OK), parent As New Form
            Dim properties As New PrinterPropertiesDialog
            properties.ShowDialog()
            properties.Settings = unnamed
            properties.Parent = parent
            properties.ShowDialog()
            properties.Settings = named
            properties.Parent = Nothing
            properties.ShowDialog()
            Assert.Equal({"This control needs a PrinterSettings object to work", "The printer name is empty", "This control needs to have a parent to work correctly"}, answer.Messages)
        End Using
        ' With all three, the menu reaches the driver's own dialog, which only Windows has.
        Using window As MainWindow = ShownWindow()
            Assert.Throws(Of NotImplementedException)(Sub() ClickMenu(window, "menu_PrinterProperties"))
        End Using
    End Sub

End Class
