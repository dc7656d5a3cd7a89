Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Math

Public Class EnvelopeEditor

    'Document handling variables
    Private Opened_FileName As String = Nothing

    ''' <summary>
    ''' Both dialogs are supplied from outside through EnvelopeOpenDialog and EnvelopeSaveDialog,
    ''' and LoadFile and SaveFileAs show them directly, so they must be assigned first.
    ''' </summary>
    Private DialogOpen As OpenFileDialog
    Private DialogSave As SaveFileDialog

    ''' <summary>
    ''' Set by Taint whenever the envelope, the elements or their order change; cleared only by a
    ''' new document, a load or a save that completed.
    ''' </summary>
    Private isTainted As Boolean = False

    ''' <summary>
    ''' When set, MakeNewEnvelope starts each new document from a clone of this instead of factory
    ''' measures.
    ''' </summary>
    Private env_Template As EnvelopeCentimetric
    ''' <summary>
    ''' The WithEvents declarations here mean that reassigning any of these fields moves the Handles
    ''' subscriptions below to the new object.
    ''' </summary>
    Private WithEvents env_Document As EnvelopeCentimetric
    Private WithEvents env_OnScreen_Vertices As EnvelopeVerticesFromCentimetersToScreenPoints
    Private WithEvents env_Printable_Vertices As EnvelopeVerticesFromCentimetersToDocumentPoints
    Private env_Shaper As EnvelopeVectorRender
    Private env_Render As EnvelopeRasterRender
    ''' <summary>
    ''' Replaced in RebindDocument by the document's own container, so the mouse, order and change
    ''' handlers always follow the current document's elements.
    ''' </summary>
    Private WithEvents env_Movables As Movables
    Private WithEvents env_Convert As MeasureConverter = MeasureConverter.Instance()
    Private WithEvents env_PrintSurface As New Printing.PrintDocument

    Public Event Rebind()

    'Document visualisation variables
    Public Enum EditMode
        HandlingBox
        Outline
        ViewOrigin
    End Enum

    Private envelope_Bitmap As Image
    Private envelope_Overlay As Image
    Private envelope_Outline As Image
    ''' <summary>
    ''' Chooses which marker RedrawMovables draws around the selected element.
    ''' </summary>
    Private edit_Mode As EditMode = EditMode.HandlingBox
    ''' <summary>
    ''' The element that took the last mouse-down; it keeps receiving mouse moves until the next
    ''' mouse-up, even if the pointer leaves its shape.
    ''' </summary>
    Private grabbedObject As IMovable = Nothing

    Private h_sizer As HSizer
    Private v_sizer As VSizer

    'What the function says on the tin
    Public Function ConfirmIfTainted() As Boolean
        ' Returns True when the caller may discard the current document: either nothing is
        ' unsaved, or the user answered Yes.
        If isTainted Then
            Dim Risp As MsgBoxResult = MsgBox("The document has not been saved. Continue without saving?", MsgBoxStyle.YesNo)
            If Risp = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        Else : Return True
        End If
    End Function

    'Values for printer settings
    Private documentOrientationPortrait As Boolean = True
    ''' <summary>
    ''' Written by PrinterSettingsUpdate and read by PrintEnvelope to choose the rotation applied to
    ''' each printed page.
    ''' </summary>
    Private documentOrientationInverted As Boolean = False

#Region "! Public Properties !"
    Public Property Envelope() As EnvelopeCentimetric
        Get
            Return env_Document
        End Get
        Set(ByVal value As EnvelopeCentimetric)
            ' Only the two vertex adapters are rebuilt here. DocumentLoad raises Rebind right
            ' after, and that also points the shaper and the element container at the new
            ' document.
            env_Document = value
            env_OnScreen_Vertices = New EnvelopeVerticesFromCentimetersToScreenPoints(env_Document)
            env_Printable_Vertices = New EnvelopeVerticesFromCentimetersToDocumentPoints(env_Document)
        End Set
    End Property

    Public Property EnvelopeSaveDialog() As SaveFileDialog
        Get
            Return DialogSave
        End Get
        Set(ByVal value As SaveFileDialog)
            DialogSave = value
        End Set
    End Property

    Public Property EnvelopeOpenDialog() As OpenFileDialog
        Get
            Return DialogOpen
        End Get
        Set(ByVal value As OpenFileDialog)
            DialogOpen = value
        End Set
    End Property

    Public Property EditingMode() As EditMode
        Get
            Return edit_Mode
        End Get
        Set(ByVal value As EditMode)
            edit_Mode = value
        End Set
    End Property

    <DesignOnly(True)> _
    Public Property EnvelopeTemplate() As EnvelopeCentimetric
        Get
            Return env_Template
        End Get
        Set(ByVal value As EnvelopeCentimetric)
            If Not value Is Nothing Then
                env_Template = value
            Else
                env_Template = Nothing
            End If
        End Set
    End Property

    Public Property EnvelopeOnScreenShape() As EnvelopeVectorRender
        Get
            Return env_Shaper
        End Get
        Set(ByVal value As EnvelopeVectorRender)
            ' A Nothing value is ignored. A new shaper is fed the on-screen vertices and handed to
            ' the raster renderer, so the screen images come from it.
            If Not value Is Nothing Then
                env_Shaper = value
                env_Shaper.SetSource(env_OnScreen_Vertices)
                env_Render.env_Shaper = env_Shaper
            End If
        End Set
    End Property

    Public ReadOnly Property Filename() As String
        Get
            Return Opened_FileName
        End Get
    End Property

    Public Property hSizer() As HSizer
        Get
            Return h_sizer
        End Get
        Set(ByVal value As HSizer)
            h_sizer = value
            ' Reads the current document, so the constructor's default envelope must exist before
            ' a sizer is assigned.
            h_sizer.Measure = env_Document.TotalWidthInCentimeters.ToString & " cm"
        End Set
    End Property

    Public Property vSizer() As VSizer
        Get
            Return v_sizer
        End Get
        Set(ByVal value As VSizer)
            v_sizer = value
            v_sizer.Measure = env_Document.TotalHeightInCentimeters.ToString & " cm"
        End Set
    End Property
#End Region
#Region "! Private methods !"
    Private Sub UpdateSizers()
        ' Each ruler spans the control and shows the envelope's size. For example, a width of 22
        ' becomes the text "22 cm".
        If h_sizer IsNot Nothing Then
            h_sizer.Width = Me.Width
            h_sizer.Measure = env_Document.TotalWidthInCentimeters.ToString & " cm"
        End If
        If v_sizer IsNot Nothing Then
            v_sizer.Height = Me.Height
            v_sizer.Measure = env_Document.TotalHeightInCentimeters.ToString & " cm"
        End If
    End Sub
    ''' <summary>
    ''' Runs whenever Rebind is raised. It recreates both coordinate adapters for env_Document and
    ''' rehooks the shaper, the renderer and the element container to the current document.
    ''' </summary>
    Private Sub RebindDocument() Handles Me.Rebind
        env_OnScreen_Vertices = New EnvelopeVerticesFromCentimetersToScreenPoints(env_Document)
        env_Printable_Vertices = New EnvelopeVerticesFromCentimetersToDocumentPoints(env_Document)
        env_Shaper.SetSource(env_OnScreen_Vertices)
        env_Render.env_Shaper = env_Shaper
        env_Movables = Envelope.GetMovables
    End Sub
#End Region
#Region "! Public methods !"
    Private auto_redraw As Boolean = True
    ''' <summary>
    ''' Remake is skipped while auto_redraw is False, which PrintEnvelope uses while the shaper
    ''' temporarily works in printer coordinates.
    ''' </summary>
    Public Sub VertexUpdate() Handles env_OnScreen_Vertices.Update
        If auto_redraw Then Remake()
    End Sub
    Public Sub Remake()
        ' The control takes the envelope's on-screen size first, so that the sizers and images
        ' made next match it.
        Me.Width = env_OnScreen_Vertices.TotalWidth
        Me.Height = env_OnScreen_Vertices.TotalHeight

        UpdateSizers()

        RefreshImages()
    End Sub
    Public Sub RefreshImages()
        ' Each old image is disposed before being replaced. This relies on all three having been
        ' created, which the constructor does.
        envelope_Bitmap.Dispose()
        envelope_Outline.Dispose()
        envelope_Overlay.Dispose()

        envelope_Bitmap = env_Render.GetEnvelopeImage
        envelope_Outline = env_Render.GetEnvelopeOutline
        envelope_Overlay = env_Render.GetEnvelopeOverlay

        Refresh()
    End Sub
    Public Sub SetSchemaLibero()
        ' The name matches the only preset the constructor defines. The change also marks the
        ' document unsaved and re-renders the images.
        env_Shaper.Preset = "Standard Display"
        PresetChanged()
        RefreshImages()
    End Sub

    ' Do the scary graphical updates
    Public Sub RedrawMovables(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        ' Painting is layered: the envelope image, then the elements from back to front in list
        ' order, then the selection marker, and finally the overlay and outline images on top.
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias

        'Send the envelope to screen
        g.DrawImage(envelope_Bitmap, New Point(0, 0))
        'Send the movables to the screen
        If Not env_Movables Is Nothing Then
            For Each o As IMovable In env_Movables.List
                o.DrawOnScreen(g)
            Next
            Dim selected As IMovable = env_Movables.GetSelection
            If Not selected Is Nothing Then
                Select Case edit_Mode
                    Case EditMode.HandlingBox
                        ' The shared system pens cannot be modified, so a clone is restyled and
                        ' then disposed.
                        Dim MyPen As Pen = DirectCast(Pens.BlueViolet.Clone, Pen)
                        MyPen.DashStyle = DashStyle.Dash
                        MyPen.Color = Color.Gray
                        MyPen.Width = 1
                        ' The handling box is drawn as returned, with no conversion, while the
                        ' other two modes convert the element's shape from document points to
                        ' screen points.
                        g.DrawLines(MyPen, selected.GetMyControlShapeF)
                        MyPen.Dispose()
                    Case EditMode.Outline
                        Dim MyPen As Pen = DirectCast(Pens.BlueViolet.Clone, Pen)
                        MyPen.DashStyle = DashStyle.Dash
                        MyPen.Color = Color.Gray
                        MyPen.Width = 1
                        ' The shape arrives in document points and is converted point by point,
                        ' using the converter's current zoom and DPI.
                        Dim MyPath As PointF() = selected.GetMyShapeF
                        Dim MyScaledPath As New List(Of PointF)
                        For Each pt As PointF In MyPath
                            pt.X = env_Convert.DocumentToScreenPointsX(pt.X)
                            pt.Y = env_Convert.DocumentToScreenPointsY(pt.Y)
                            MyScaledPath.Add(pt)
                        Next
                        g.DrawLines(MyPen, MyScaledPath.ToArray)
                        MyPen.Dispose()
                    Case EditMode.ViewOrigin
                        Dim MyPen As Pen = DirectCast(Pens.BlueViolet.Clone, Pen)
                        MyPen.DashStyle = DashStyle.Dash
                        MyPen.Color = Color.Gray
                        MyPen.Width = 1
                        Dim MyPath As PointF() = selected.GetMyShapeF
                        Dim MyScaledPath As New List(Of PointF)
                        For Each pt As PointF In MyPath
                            pt.X = env_Convert.DocumentToScreenPointsX(pt.X)
                            pt.Y = env_Convert.DocumentToScreenPointsY(pt.Y)
                            MyScaledPath.Add(pt)
                        Next
                        g.DrawLines(MyPen, MyScaledPath.ToArray)
                        ' The leftmost point and the topmost point are tracked separately. For
                        ' example, for a diamond (10,50),(50,10),(90,50),(50,90), leftMost is
                        ' (10,50) and topMost is (50,10).
                        Dim first As Boolean = True
                        Dim leftMost As PointF, topMost As PointF
                        For Each pt As PointF In MyScaledPath
                            If first Then
                                leftMost = pt : topMost = pt
                                first = False
                            Else
                                If leftMost.X > pt.X Then leftMost = pt
                                If topMost.Y > pt.Y Then topMost = pt
                            End If
                        Next
                        ' Continuing the example, the origin is (10,10); the two lines drawn next
                        ' run from each extreme point to that corner.
                        Dim origin As New PointF(leftMost.X, topMost.Y)
                        g.DrawLine(MyPen, topMost, origin)
                        g.DrawLine(MyPen, leftMost, origin)
                        MyPen.Dispose()
                End Select
            End If
        End If
        g.SmoothingMode = SmoothingMode.HighQuality
        'Send the overlay graphics to the screen
        If showOverlay And Not envelope_Overlay Is Nothing Then
            g.DrawImage(envelope_Overlay, 0, 0)
        End If
        'Send the envelope outline to the screen
        If showOutline And Not envelope_Outline Is Nothing Then
            g.DrawImage(envelope_Outline, 0, 0)
        End If
    End Sub

    'Method for GUI
    Private Sub Focus_When_Chosen() Handles env_Movables.OnActivate
        ' OnActivate is raised only for a non-Nothing choice. The cast requires every element that
        ' can be chosen to be a Control.
        Dim chosen As Control = DirectCast(env_Movables.GetSelection, Control)
        chosen.Focus()
    End Sub
    Public Sub Activate_Clicked_Object(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point) Handles env_Movables.OnMouseClick
        ' A click on empty space finds no target and leaves the current selection unchanged.
        Dim target As IMovable = Get_Target(onScreen)
        If Not target Is Nothing Then env_Movables.Choose(target)
    End Sub

    Public Function Get_Target(ByVal onScreen As Point) As IMovable
        ' The screen point is made relative to this control, then converted to document points,
        ' because the element shapes are tested in document points.
        Dim hitPoint As Point = Me.PointToClient(onScreen)
        'determine which child window of the image is selected
        Dim B As New Bitmap(Me.Width, Me.Height)
        Dim G As Graphics = Graphics.FromImage(B)
        hitPoint.X = env_Convert.ScreenXToDocumentPoints(hitPoint.X)
        hitPoint.Y = env_Convert.ScreenYToDocumentPoints(hitPoint.Y)
        Dim curObject As Object = Nothing
        If Not env_Movables Is Nothing Then
            ' Every element is tested, and a later hit overwrites an earlier one. Because the list
            ' runs from back to front, the frontmost element under the point wins.
            For Each mov As IMovable In env_Movables.List
                Dim gp As New Drawing2D.GraphicsPath
                gp.AddPolygon(mov.GetMyShapeF)
                If gp.IsVisible(hitPoint, G) Then curObject = mov
                gp.Dispose()
            Next
        End If
        G.Dispose()
        B.Dispose()
        Return DirectCast(curObject, IMovable)
    End Function
    Public Sub Retarget_OnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point) Handles env_Movables.OnMouseMove
        ' Mouse moves with nothing grabbed are ignored.
        If Not grabbedObject Is Nothing Then
            grabbedObject.Process_MouseMove(sender, e)
        End If
    End Sub
    Public Sub Retarget_OnMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point) Handles env_Movables.OnMouseDown
        'determine which child window of the image is selected
        Dim hit As IMovable = Get_Target(onScreen)
        If hit IsNot Nothing Then
            hit.Process_MouseDown(sender, e)
            grabbedObject = hit
        End If
    End Sub
    Public Sub Retarget_OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point) Handles env_Movables.OnMouseUp
        If Not grabbedObject Is Nothing Then
            grabbedObject.Process_MouseUp(sender, e)
            grabbedObject = Nothing
        End If
    End Sub

    Public Sub AddImageFromFile(ByVal imageFileName As String)
        Try
            ' GDI+ reports a missing file as FileNotFoundException and an unreadable image format
            ' as OutOfMemoryException, which is what the two Catch blocks map to messages.
            Dim bmp As Bitmap = Bitmap.FromFile(imageFileName, True)
            ' The file name is the part after the last slash of either kind. For example,
            ' "C:\pics\logo.png" gives "logo.png".
            Dim splitted As String() = imageFileName.Split("\"c, "/"c)
            Dim imageName As String = splitted(splitted.Length - 1)
            Dim Ans As MovablePicture = env_Document.AddImage(bmp, imageName)
            Ans.Parent = Me
        Catch ex As System.IO.FileNotFoundException
            MessageBox.Show("Error opening file:  cannot access specified file")
        Catch ex As System.OutOfMemoryException
            MessageBox.Show("Error opening file:  unknown file format or invalid pixel depth")
        End Try
    End Sub
    Public Sub AddLabel()
        Dim Ans As MovableLabel = env_Document.AddLabel("Text")
        Ans.Parent = Me
    End Sub
    Public Sub RemoveSelected()
        ' Remove raises OnRemove, which reaches RefreshApp (clearing the selection and redrawing)
        ' and OrderChanged (marking the document unsaved).
        Dim temp As Object = env_Movables.GetSelection
        If Not temp Is Nothing Then env_Movables.Remove(temp)
    End Sub

    Public Sub CreateNew()
        Dim Resp As Boolean = ConfirmIfTainted()
        If Resp = True Then
            ' The old elements are disposed before the envelope is replaced, so none remain
            ' attached to this control.
            env_Movables.DisposeChildren()
            MakeNewEnvelope()
            isTainted = False
        End If
    End Sub
    Protected Sub MakeNewEnvelope()
        If Not env_Template Is Nothing Then
            ' The template is cloned so that editing the new document leaves the template
            ' unchanged.
            env_Document = DirectCast(env_Template.Clone(), EnvelopeCentimetric)
        Else
            env_Document = New EnvelopeCentimetric
        End If
        Opened_FileName = Nothing
        RaiseEvent Rebind()
        RefreshApp()
    End Sub
    Public Sub SaveFile()
        ' A document that was never saved or loaded has no path, so the user is asked for one.
        If Not Opened_FileName Is Nothing Then
            DocumentSave(Opened_FileName)
        Else
            SaveFileAs()
        End If
    End Sub
    Public Sub SaveFileAs()
        Dim Ans As DialogResult = DialogSave.ShowDialog
        If Ans = DialogResult.OK Then
            ' Opened_FileName takes the chosen path once DocumentSave returns.
            DocumentSave(DialogSave.FileName)
            Opened_FileName = DialogSave.FileName
        End If
    End Sub
    Protected Sub DocumentSave(ByVal FileName As String)
        Dim MyFormatter As New BinaryFormatter
        Try
            ' FileMode.Create replaces any existing file of that name.
            Using MyStream As New FileStream(FileName, FileMode.Create)
                Dim MyList As New List(Of DataBlock)
                MyList.Add(Envelope.GetSerializer)
                ' The file holds one list: the envelope block first, then one block per element in
                ' stacking order, then the editor status. DocumentLoad depends on this order.
                For Each o As Object In env_Movables.List
                    MyList.Add(o.GetSerializer)
                Next
                Dim MySettings As New EditorStatus
                MySettings.ChosenPreset = env_Shaper.Preset
                MyList.Add(MySettings.GetSerializer)
                MyFormatter.Serialize(MyStream, MyList)
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            MessageBox.Show("Error saving file:  cannot write specified file")
            Return
        End Try

        ' Reached only when the write succeeded, because the Catch block returns early.
        isTainted = False
    End Sub
    Public Sub LoadFile()
        Dim Resp As Boolean = ConfirmIfTainted()
        If Resp = True Then
            Dim Ans As DialogResult = DialogOpen.ShowDialog
            If Ans = DialogResult.OK Then
                DocumentLoad(DialogOpen.FileName)
            End If
        End If
    End Sub
    Protected Sub DocumentLoad(ByVal FileName As String)
        ' The DocumentBinder restricts which types the file may create during deserialization.
        Dim MyFormatter As New BinaryFormatter With {.Binder = New DocumentBinder}
        Dim MyList As List(Of DataBlock)

        Try
            Using MyStream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
                MyList = DirectCast(MyFormatter.Deserialize(MyStream), List(Of DataBlock))
            End Using
        Catch ex As Runtime.Serialization.SerializationException
            MessageBox.Show("Error opening file:  not a document or damaged")
            Return
        End Try

        ' Current elements are disposed only after the file has been read, so a file that fails to
        ' read leaves the open document untouched.
        env_Movables.DisposeChildren()

        For Each obj As DataBlock In MyList
            ' The envelope block must come before the element blocks, because Rebind replaces
            ' env_Movables, and the elements are attached to whichever container is current when
            ' they are read.
            If obj.Type = DataBlockType.Envelope Then
                Envelope = DirectCast(obj.Data, EnvelopeCentimetric)
                RaiseEvent Rebind()
            End If
            If obj.Type = DataBlockType.MovableImage Then
                ' Each element joins the current container and is placed on this control.
                Dim temp As MovablePicture = TryCast(obj.Data, MovablePicture)
                temp.SetManager(env_Movables)
                temp.Parent = Me
            End If
            If obj.Type = DataBlockType.MovableLabel Then
                Dim temp As MovableLabel = TryCast(obj.Data, MovableLabel)
                temp.SetManager(env_Movables)
                temp.Parent = Me
            End If
            ' The preset is restored, then Rebind rehooks the shaper to the on-screen vertices.
            If obj.Type = DataBlockType.EditorStatus Then
                Dim temp As EditorStatus = TryCast(obj.Data, EditorStatus)
                env_Shaper.Preset = temp.ChosenPreset
                RaiseEvent Rebind()
            End If
        Next

        ' After a load, SaveFile writes back to the same file.
        Opened_FileName = FileName

        isTainted = False
        RefreshApp()
    End Sub
    Public Sub RefreshApp() Handles env_Movables.OnRemove
        ' Runs after a new document, a load or any removal. It clears the selection, resizes,
        ' re-renders and repaints.
        env_Movables.Choose(Nothing)
        Remake()
        Refresh()
    End Sub

#End Region
#Region "! Handling of tainting"
    ''' <summary>
    ''' Content edits, order changes, removals and envelope changes all end in Taint, so
    ''' ConfirmIfTainted can warn before they are lost.
    ''' </summary>
    Public Sub ContentChanged(ByRef movable As IMovable) Handles env_Movables.OnChange
        Taint()
    End Sub
    Public Sub OrderChanged() Handles env_Movables.OnChangeOrder, env_Movables.OnRemove
        Taint()
    End Sub
    Public Sub EnvelopeChanged() Handles env_Document.Change
        Taint()
    End Sub
    Public Sub PresetChanged()
        Taint()
    End Sub
    Public Sub Taint()
        isTainted = True
    End Sub
#End Region

    Public Function GetMovables() As Movables
        Return env_Movables
    End Function
    Public Function GetConverter() As MeasureConverter
        Return env_Convert
    End Function

#Region "! Printing Code !"
    ''' <summary>
    ''' Settings apply to the print document. Without a forced orientation, the page is treated as
    ''' not inverted and as portrait when the paper is taller than it is wide; for example, 827 ×
    ''' 1169 hundredths of an inch is portrait.
    ''' </summary>
    Public Sub PrinterSettingsUpdate(ByVal chosenSettings As System.Drawing.Printing.PrinterSettings, ByVal forcedOrientation As Boolean, ByVal orientationPortrait As Boolean, ByVal orientationInverted As Boolean)
        env_PrintSurface.PrinterSettings = chosenSettings
        If forcedOrientation Then
            Me.documentOrientationPortrait = orientationPortrait
            Me.documentOrientationInverted = orientationInverted
        Else
            Me.documentOrientationInverted = False
            If env_PrintSurface.DefaultPageSettings.PaperSize.Height > env_PrintSurface.DefaultPageSettings.PaperSize.Width Then
                Me.documentOrientationPortrait = True
            Else
                Me.documentOrientationPortrait = False
            End If
        End If
    End Sub
    Public Sub Print()
        env_PrintSurface.Print()
    End Sub
    Public Sub PrintPreview()
        Dim ppd As New PrintPreviewDialog
        ppd.Document = env_PrintSurface
        ppd.ShowDialog()
        ppd.Dispose()
    End Sub
    Private Sub PrintEnvelope(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles env_PrintSurface.PrintPage
        'Obtain paper_Height and paper_Width in pixels assuming passed graphics were set to pixels
        Dim paper_Height As Single = env_PrintSurface.DefaultPageSettings.PaperSize.Height * 3
        Dim paper_Width As Single = env_PrintSurface.DefaultPageSettings.PaperSize.Width * 3
        ' Centimetres are converted to 1/300 inch: for example, 22 cm / 2.54 × 300 ≈ 2598.4.
        Dim envelope_Height As Single = CSng(env_Document.TotalHeightInCentimeters / 2.54 * 300.0)
        Dim envelope_Width As Single = CSng(env_Document.TotalWidthInCentimeters / 2.54 * 300.0)
        Dim envelope_X As Single = (paper_Width - envelope_Height) / 2
        Dim envelope_Y As Single = (paper_Height - envelope_Width) / 2
        Dim printer_HardMarginY As Single = env_PrintSurface.PrinterSettings.DefaultPageSettings.HardMarginY * 3
        Dim printer_HardMarginX As Single = env_PrintSurface.PrinterSettings.DefaultPageSettings.HardMarginX * 3
        env_PrintSurface.OriginAtMargins = False
        ' In portrait the page is turned 90 degrees so the envelope's width runs down the paper,
        ' and the hard margins are subtracted so that the paper's edge, not the printable area, is
        ' the origin.
        If documentOrientationPortrait Then
            e.Graphics.PageUnit = GraphicsUnit.Document
            If documentOrientationInverted Then
                e.Graphics.RotateTransform(90.0)
                e.Graphics.TranslateTransform(-printer_HardMarginY, printer_HardMarginX - (envelope_Height + envelope_X))
                ' In the inverted case the axes are then moved to the envelope's far corner and
                ' turned 180 degrees, which prints the envelope upside down in the same place.
                e.Graphics.TranslateTransform(envelope_Width, envelope_Height)
                e.Graphics.RotateTransform(180.0)
            Else
                e.Graphics.RotateTransform(90.0)
                e.Graphics.TranslateTransform(-printer_HardMarginY, printer_HardMarginX - (envelope_Height + envelope_X))
            End If
        Else
            e.Graphics.PageUnit = GraphicsUnit.Document
            e.Graphics.TranslateTransform(envelope_Y, -printer_HardMarginY)
        End If
        ' Drawing is clipped to the envelope's size in document points.
        e.Graphics.Clip = New Region(New RectangleF(0, 0, env_Printable_Vertices.TotalWidth, env_Printable_Vertices.TotalHeight))

        'Draw the movables on the document
        If Not env_Movables Is Nothing Then
            ' The elements are drawn first, so the mask drawn next covers any part of them lying
            ' outside the printable area.
            For Each o As IMovable In env_Movables.List
                o.DrawOnDocument(e.Graphics)
            Next
        End If

        ' Redraws are suspended while the shaper uses printer coordinates, so that a vertex update
        ' meanwhile cannot rebuild the screen images at print scale.
        auto_redraw = False

        env_Shaper.SetSource(env_Printable_Vertices)
        ' The mask paints forbidden zones white and leaves the printable area transparent,
        ' blanking them on paper.
        e.Graphics.DrawImage(env_Render.DrawEnvelopeImageMask(Color.White, Color.Transparent), 0, 0, env_Printable_Vertices.TotalWidth, env_Printable_Vertices.TotalHeight)

        Dim MyPen As Pen = DirectCast(Pens.White.Clone, Pen)
        MyPen.Width = 2
        e.Graphics.DrawRectangle(MyPen, 0, 0, env_Printable_Vertices.TotalWidth, env_Printable_Vertices.TotalHeight)
        MyPen.Dispose()

        ' The shaper is switched back to screen coordinates before redraws resume.
        env_Shaper.SetSource(env_OnScreen_Vertices)
        auto_redraw = True

        ' The transform is cleared so nothing of this page's rotation or offset carries into later
        ' drawing on the same Graphics.
        e.Graphics.ResetTransform()
    End Sub

#End Region

#Region "! Overrides !"
    Public Sub New()
        InitializeComponent()

        ' The element container is created before the document and passed to it, so the editor and
        ' the envelope share the same elements.
        env_Convert = MeasureConverter.Instance
        env_Movables = New Movables
        env_Document = New EnvelopeCentimetric(env_Movables)
        env_OnScreen_Vertices = New EnvelopeVerticesFromCentimetersToScreenPoints(env_Document)
        env_Printable_Vertices = New EnvelopeVerticesFromCentimetersToDocumentPoints(env_Document)
        env_Shaper = New EnvelopeVectorRender(env_OnScreen_Vertices)
        ' The single preset "Standard Display" is built from the safeMask, showBottom and
        ' showStamp fields, whose initializers have already run by this point.
        env_Shaper.Presets = {New FlagPreset With {.PresetName = "Standard Display", .PresetFlags = {New Flag("SafeMask", safeMask), New Flag("ShowBottom", showBottom), New Flag("ShowStamp", showStamp)}}}
        env_Render = New EnvelopeRasterRender

        env_Render.env_Shaper = env_Shaper

        ' Double buffering with user painting keeps the layered paint in RedrawMovables from
        ' flickering.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        envelope_Bitmap = env_Render.GetEnvelopeImage
        envelope_Outline = env_Render.GetEnvelopeOutline
        envelope_Overlay = env_Render.GetEnvelopeOverlay

        Me.Width = env_OnScreen_Vertices.TotalWidth
        Me.Height = env_OnScreen_Vertices.TotalHeight

        UpdateSizers()

        env_Convert.ScreenZoom = ZoomEnum.Quarter
        env_Convert.ScreenDpiX = 96
        env_Convert.ScreenDpiY = 96
    End Sub

    ''' <summary>
    ''' Elements ask for a repaint through the container's DoRedraw event, and this handler performs
    ''' it.
    ''' </summary>
    Private Sub DoRedraw() Handles env_Movables.DoRedraw
        Refresh()
    End Sub
#End Region

#Region "! Is it safe showing 'Mask' zone ?"
    Private showMask As Boolean = True
    Private safeMask As Boolean = False
#End Region
#Region "! Show/Hide Envelope Elements !"
    Private showBottom As Boolean = False
    Private showStamp As Boolean = False

    Private showOutline As Boolean = True
    Private showOverlay As Boolean = True

    Private showPrimaryOutline As Boolean = True
    Private showSecondaryOutline As Boolean = True

    Private showDelimiter As Boolean = True

#End Region

End Class
