' Implements a movable, rotatable text label on a PictureBox. Its lines of text are drawn into a
' 300 dpi bitmap, scaled to the screen and rotated, and the label is placed by a position in
' document units that the shared MeasureConverter maps to the control's Location. A property
' change raises doLabelRender, doLabelResize or doLabelRotate, and the handlers chain TextRender,
' MakeOnScreenBuffer, ImageRotation and ImagePositioning, so each stage reads the fields the stage
' before it wrote. Mouse, wheel and key input go through a Movables manager when one is set, and
' are handled here directly otherwise. Pause and Restart bracket interactive edits, holding back
' redraw and change notifications until the edit ends, while GetObjectData and the matching
' constructor store and rebuild the label.
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization

<SerializableAttribute()> Partial Public Class MovableLabel
    Inherits Windows.Forms.PictureBox
    Implements System.ComponentModel.ICustomTypeDescriptor, IMovable, ComponentModel.INotifyPropertyChanged
#Region "EVENTI_GRAPHICS"
    ''' <summary>
    ''' These private events link the rendering stages. Each is handled by a Handles method below,
    ''' except doLabelResize, whose handler is attached in the constructor.
    ''' </summary>
    Private Event doLabelRotate()
    Private Event doLabelRender()
    Private Event doLabelResize()
    Private Event doLabelPositioning()
    Public Event Changed As IMovable.ChangedEventHandler Implements IMovable.Changed
#End Region
    ' Campi privati per memorizzare valori di proprietà  
    Private Const DocumentResolution As Integer = 300
    ''' <summary>
    ''' With DocumentResolution this turns a font size in points into text-bitmap pixels: 12 pt
    ''' becomes 12 * 300 / 72 = 50.
    ''' </summary>
    Private Const PtPerInch As Integer = 72
    ''' <summary>
    ''' Gap above the first line in document units. TextRender places the top of the first line at
    ''' exactly this y.
    ''' </summary>
    Private m_InitialLineSpacing As Int32 = 0
    ''' <summary>
    ''' DocumentResolution / 10 is 30 document units. That is 30 pixels in the 300 dpi text
    ''' bitmap, a tenth of an inch.
    ''' </summary>
    Private m_LineSpacing As Int32 = DocumentResolution / 10
    ''' <summary>
    ''' Gap added below the last line before TextRender fixes the bitmap height.
    ''' </summary>
    Private m_FinalLineSpacing As Int32 = DocumentResolution / 10
    ''' <summary>
    ''' The spacing setters compare the incoming value in centimeters against this and ignore
    ''' anything of 300 or more.
    ''' </summary>
    Private Const m_MaxGap As Integer = 300
    ''' <summary>
    ''' FontFace ignores any font whose SizeInPoints is 283 or more.
    ''' </summary>
    Private Const MaxSize As Integer = 283
    ''' <summary>
    ''' Window message sent by Pause with wParam 0 and by Restart with wParam 1.
    ''' </summary>
    Private Const WM_SetRedraw As Int32 = &HB
    ''' <summary>
    ''' Set between Pause and Restart. While it is true, UpdateAllProperties raises nothing, so the
    ''' nested setters of one edit produce no notifications until Restart sends one.
    ''' </summary>
    Private m_Paused As Boolean
    Private m_Width As Int32
    Private m_Height As Int32
    Private m_Font As Font = New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular, GraphicsUnit.Millimeter)
    Private m_Color As Color = Color.Black
    ''' <summary>
    ''' Top-left corner in document units. The Position setter derives the control's Location from
    ''' it on every assignment.
    ''' </summary>
    Private m_Position As Point
    ''' <summary>
    ''' Held as an integer and multiplied by m_Rotation in ImageRotation, so the enum's numeric
    ''' value sets the sense of the turn.
    ''' </summary>
    Private m_Direction As Int32
    Private m_Rotation As Int32
    ''' <summary>
    ''' Rotated corners relative to Position, kept in the order upper-left, upper-right, lower-left,
    ''' lower-right of the unrotated text. ImageRotation refills this array and the three below it.
    ''' </summary>
    Private m_Doc_Vertices(3) As Point
    Private m_Doc_VerticesF(3) As PointF
    Private m_Screen_Vertices(3) As Point
    Private m_Screen_VerticesF(3) As PointF
    ''' <summary>
    ''' These hold the unrotated corners at screen and document scale. MakeOnScreenBuffer sets them,
    ''' and ImageRotation copies them before each turn, so successive rotations always start from
    ''' the upright box and never accumulate.
    ''' </summary>
    Private m_Resized_OnScreen_ImageVertices(3) As Point
    Private m_Resized_Document_ImageVertices(3) As Point
    ''' <summary>
    ''' Size of the screen-scaled bitmap, kept at least 1 by MakeOnScreenBuffer.
    ''' </summary>
    Private m_OriginalImage_Screen_Width As Int32
    Private m_OriginalImage_Screen_Height As Int32
    ''' <summary>
    ''' Size of the 300 dpi text bitmap, written by TextRender and reported by the dimension
    ''' properties.
    ''' </summary>
    Private m_OriginalImage_Doc_Width As Int32
    Private m_OriginalImage_Doc_Height As Int32
    ''' <summary>
    ''' The rotated screen image drawn by DrawOnScreen. Each of these three bitmaps is disposed
    ''' before it is replaced.
    ''' </summary>
    Private m_RenderedText As Bitmap
    ''' <summary>
    ''' The unrotated 300 dpi text image, drawn onto the document by DrawOnDocument.
    ''' </summary>
    Private m_OriginalLabelImage As Bitmap
    ''' <summary>
    ''' The text image scaled to the screen; it is the source that ImageRotation rotates.
    ''' </summary>
    Private m_ResizedToScreenLabelImage As Bitmap
    Private m_CursorPosition As Point
    ''' <summary>
    ''' True while the middle button is held. During that time the mouse wheel selects the label but
    ''' does not rotate it.
    ''' </summary>
    Private m_Middle As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so that the converter's ScreenScaleChange event reaches
    ''' RepositionAndResize.
    ''' </summary>
    Private WithEvents m_Convert As MeasureConverter = MeasureConverter.Instance

    Private m_Name As String

#Region "WHAT THE TEXT ISLIKE?"
    Private m_Lines As New List(Of String)
    ''' <summary>
    ''' Copies the items, so later changes to the caller's list do not reach the label, then renders
    ''' and notifies.
    ''' </summary>
    Public Sub SetLines(ByVal newLines As List(Of String))
        m_Lines.Clear()
        For Each line As String In newLines
            m_Lines.Add(line)
        Next
        RaiseEvent doLabelRender()
        UpdateAllProperties()
    End Sub
    ''' <summary>
    ''' Returns a copy, so callers cannot change the rendered lines without going through SetLines.
    ''' </summary>
    Public Function GetLines() As List(Of String)
        Dim result As New List(Of String)
        For Each item As String In m_Lines
            result.Add(item)
        Next
        Return result
    End Function
#End Region
#Region "PROPRIETY"
    <DisplayName("Sense of rotation"), CategoryAttribute("Rotation")> Public Property Direction() As DirectionEnum Implements IMovable.Direction
        Get
            ' The field is stored as an Int32 and cast back to the enum here.
            Return CType(m_Direction, DirectionEnum)
        End Get
        Set(ByVal value As DirectionEnum)
            m_Direction = value
            RaiseEvent doLabelRotate()
            UpdateAllProperties()
        End Set
    End Property
    <CategoryAttribute("Rotation"), DisplayName("Angle")> Public Property Rotation() As Int32 Implements IMovable.Rotation
        Get
            Return m_Rotation
        End Get
        Set(value As Int32)
            ' VB Mod keeps the sign of the dividend, so negative input is wrapped by adding 360.
            ' For example, -5 becomes 355 and 725 becomes 5, which keeps the angle within 0 to
            ' 359.
            Dim angle As Int32 = value Mod 360
            If angle < 0 Then angle = 360 + angle
            m_Rotation = angle
            RaiseEvent doLabelRotate()
            UpdateAllProperties()
        End Set
    End Property
    ''' <summary>
    ''' Works directly on Position.Y in document units; the Position setter moves the control.
    ''' </summary>
    <DisplayName("From top side (pt)"), CategoryAttribute("Position (Points)")> Public Property FromTopPt() As Int32 Implements IMovable.FromTopPt
        Get
            Return Position.Y
        End Get
        Set(value As Int32)
            Position = New Point(Position.X, value)
            UpdateAllProperties()
        End Set
    End Property
    <DisplayName("from left side  (pt)"), CategoryAttribute("Position (Points)")> Public Property FromLeftPt() As Int32 Implements IMovable.FromLeftPt
        Get
            Return Position.X
        End Get
        Set(value As Int32)
            Position = New Point(value, Position.Y)
            UpdateAllProperties()
        End Set
    End Property
    <DisplayName("From the top side (cm)"), CategoryAttribute("Position (Centimeters)")> Public Property FromTopCm() As Single Implements IMovable.FromTopCm
        Get
            ' Converts the document-unit position to centimeters through the shared converter, and
            ' the setter converts back the same way.
            Return m_Convert.DocumentPointsToCentimeters(Position.Y)
        End Get
        Set(value As Single)
            ' Measure scale factor from converter 
            Position = New Point(Position.X, m_Convert.CentimetersToDocumentPoints(value))
            UpdateAllProperties()
        End Set
    End Property
    <DisplayName("From left side (cm)"), CategoryAttribute("Position (Centimeters)")> Public Property FromLeftCm() As Single Implements IMovable.FromLeftCm
        Get
            Return m_Convert.DocumentPointsToCentimeters(Position.X)
        End Get
        Set(value As Single)
            ' Measure scale factor from converter 
            Position = New Point(m_Convert.CentimetersToDocumentPoints(value), Position.Y)
            UpdateAllProperties()
        End Set
    End Property
    <CategoryAttribute("Dimensions (Points)"), DisplayName("Width (pt)")> Public Property LarghezzaPt() As Int32 Implements IMovable.LarghezzaPt
        Get
            ' This is the width of the unrotated text bitmap, so rotating the label does not
            ' change it.
            Return m_OriginalImage_Doc_Width
        End Get
        Set(value As Int32)

        End Set
    End Property
    <DisplayName("Height (pt)"), CategoryAttribute("Dimensions (Points)")> Public Property AltezzaPt() As Int32 Implements IMovable.AltezzaPt
        Get
            Return m_OriginalImage_Doc_Height
        End Get
        Set(value As Int32)

        End Set
    End Property
    <DisplayName("Width (cm)"), CategoryAttribute("Dimensions (centimeters)")> Public Property LarghezzaCm() As Single Implements IMovable.LarghezzaCm
        Get
            Return m_Convert.DocumentPointsToCentimeters(m_OriginalImage_Doc_Width)
        End Get
        Set(value As Single)

        End Set
    End Property
    <DisplayName("Height (cm)"), CategoryAttribute("Dimensions (centimeters)")> Public Property AltezzaCm() As Single Implements IMovable.AltezzaCm
        Get
            Return m_Convert.DocumentPointsToCentimeters(m_OriginalImage_Doc_Height)
        End Get
        Set(value As Single)

        End Set
    End Property
    <CategoryAttribute("Positioning")>
    Public ReadOnly Property Vertex() As PointF()
        Get
            ' Gives the rotated float corners as absolute document positions in centimeters, in
            ' the stored corner order.
            Return GetUserReadableCoordinates(m_Doc_VerticesF)
        End Get
    End Property
    <DisplayName("Font"), CategoryAttribute("Style")> Public Property FontFace() As Font
        Get
            Return m_Font
        End Get
        Set(value As Font)
            ' A Nothing font is ignored without error, and so is an oversize one, which leaves the
            ' current font in place.
            If value Is Nothing Then
            ElseIf value.SizeInPoints < MaxSize Then
                m_Font = value
                RaiseEvent doLabelRender()
                UpdateAllProperties()
            End If
        End Set
    End Property
    <DisplayName("Colour"), CategoryAttribute("Style")> Public Property FontColor() As Color
        Get
            Return m_Color
        End Get
        Set(value As Color)
            ' Forces a transparent background on every colour change, then re-renders the text
            ' with the new brush colour.
            Me.BackColor = Color.Transparent
            m_Color = value
            RaiseEvent doLabelRender()
            UpdateAllProperties()
        End Set
    End Property
    <DisplayName("Spacing"), CategoryAttribute("Style")> Public Property LineSpacing() As Single
        Get
            ' Stored in document units and shown in centimeters. The setter converts back, so the
            ' value read back can differ slightly from the one set.
            Return m_Convert.DocumentPointsToCentimeters(m_LineSpacing)
        End Get
        Set(value As Single)
            ' Only values below 300 cm pass this check; negative values are accepted.
            If value < m_MaxGap Then
                m_LineSpacing = m_Convert.CentimetersToDocumentPoints(value)
                RaiseEvent doLabelRender()
                UpdateAllProperties()
            End If
        End Set
    End Property
    <CategoryAttribute("Style"), DisplayName("Initial spacing")> Public Property InitialLineSpacing() As Single
        Get
            ' Same storage, conversion and limit as LineSpacing, applied to the gap above the
            ' first line.
            Return m_Convert.DocumentPointsToCentimeters(m_InitialLineSpacing)
        End Get
        Set(value As Single)
            If value < m_MaxGap Then
                m_InitialLineSpacing = m_Convert.CentimetersToDocumentPoints(value)
                RaiseEvent doLabelRender()
                UpdateAllProperties()
            End If
        End Set
    End Property
    <CategoryAttribute("Style"), DisplayName("Final spacing")> Public Property FinalLineSpacing() As Single
        Get
            ' Same storage, conversion and limit as LineSpacing, applied to the gap below the last
            ' line.
            Return m_Convert.DocumentPointsToCentimeters(m_FinalLineSpacing)
        End Get
        Set(value As Single)
            If value < m_MaxGap Then
                m_FinalLineSpacing = m_Convert.CentimetersToDocumentPoints(value)
                RaiseEvent doLabelRender()
                UpdateAllProperties()
            End If
        End Set
    End Property
    Public Property Nome() As String Implements IMovable.Nome
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            ' Stored and restored by the serialization code below.
            m_Name = value
        End Set
    End Property
#End Region
#Region "COORDINATE"
    ''' <summary>
    ''' Adds Position to each relative corner, then converts to centimeters. With Position (100,
    ''' 50), the corner (20, 0) becomes the document points (120, 50) before conversion.
    ''' </summary>
    Private Function GetUserReadableCoordinates(ByVal pVertexArray() As PointF) As PointF()
        Dim results As New List(Of PointF)
        For Each item As PointF In pVertexArray
            results.Add(New PointF(m_Convert.DocumentPointsToCentimeters(item.X + Position.X),
                                   m_Convert.DocumentPointsToCentimeters(item.Y + Position.Y)))
        Next
        Return results.ToArray
    End Function
    ''' <summary>
    ''' Reverses the offset applied above: each coordinate is rounded by CInt, which rounds halves
    ''' to even, so 10.5 becomes 10, and Position is then subtracted.
    ''' </summary>
    Private Function GetLocalObjectCoordinates(ByVal pVertexArray() As PointF) As Point()
        Dim results As New List(Of Point)
        For Each item As PointF In pVertexArray
            results.Add(New Point(CInt(item.X) - Position.X, CInt(item.Y) - Position.Y))
        Next
        Return results.ToArray
    End Function

    Public Property Position() As Point
        Get
            Return m_Position
        End Get
        Set(value As Point)
            m_Position = value
            ' Location is in screen units, so the stored document position is converted axis by
            ' axis each time it is set.
            MyBase.Location = New Point(m_Convert.DocumentToScreenPointsX(value.X),
                                        m_Convert.DocumentToScreenPointsY(value.Y))
            UpdateAllProperties()
        End Set
    End Property
    Public Property SurfaceWidth() As Int32
        Get
            Return m_Width
        End Get
        Set(value As Int32)
            ' Keeps the size in document units, and gives the control its screen-scaled width.
            m_Width = value
            MyBase.Width = m_Convert.DocumentToScreenPointsX(m_Width)
            UpdateAllProperties()
        End Set
    End Property
    Public Property SurfaceHeight() As Int32
        Get
            Return m_Height
        End Get
        Set(value As Int32)
            m_Height = value
            MyBase.Height = m_Convert.DocumentToScreenPointsY(m_Height)
            UpdateAllProperties()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Swaps the last two corners so the outline runs upper-left, upper-right, lower-right,
    ''' lower-left, offsets them by Position and repeats the first point at the end. The result is a
    ''' closed polygon of five points.
    ''' </summary>
    Public Function GetMyShape() As Point() Implements IMovable.GetMyShape
        Dim lowerRight As Point
        Dim copy_vertices() As Point = CType(m_Doc_Vertices.Clone, Point())
        lowerRight = copy_vertices(3)
        copy_vertices(3) = copy_vertices(2)
        copy_vertices(2) = lowerRight
        Dim result As New List(Of Point)
        For Each item As Point In copy_vertices
            result.Add(New Point(item.X + Position.X, item.Y + Position.Y))
        Next
        result.Add(result(0))
        Return result.ToArray
    End Function
    ''' <summary>
    ''' Does the same reordering and closing as GetMyShape, on the float corners, which keep the
    ''' fractions left by the rotation.
    ''' </summary>
    Public Function GetMyShapeF() As PointF() Implements IMovable.GetMyShapeF
        Dim lowerRight As PointF
        Dim copy_vertices() As PointF = CType(m_Doc_VerticesF.Clone, PointF())
        lowerRight = copy_vertices(3)
        copy_vertices(3) = copy_vertices(2)
        copy_vertices(2) = lowerRight
        Dim result As New List(Of PointF)
        For Each item As PointF In copy_vertices
            result.Add(New PointF(item.X + Position.X, item.Y + Position.Y))
        Next
        result.Add(result(0))
        Return result.ToArray
    End Function
    ''' <summary>
    ''' Returns the four corners in stored order, offset by Position, without closing the polygon.
    ''' </summary>
    Public Function GetMyParallelogram() As Point()
        Dim copy_vertices() As Point = CType(m_Doc_Vertices.Clone, Point())
        Dim result As New List(Of Point)
        For Each item As Point In copy_vertices
            result.Add(New Point(item.X + Position.X, item.Y + Position.Y))
        Next
        Return result.ToArray
    End Function
    Public Function GetMyParallelogramF() As PointF()
        Dim copy_vertices() As PointF = CType(m_Doc_VerticesF.Clone, PointF())
        Dim result As New List(Of PointF)
        For Each item As PointF In copy_vertices
            result.Add(New PointF(item.X + Position.X, item.Y + Position.Y))
        Next
        Return result.ToArray
    End Function
    ''' <summary>
    ''' Does the same reordering and closing as GetMyShape, but uses the screen corners offset by
    ''' the control's Location.
    ''' </summary>
    Public Function GetMyScreenShape() As Point()
        Dim lowerRight As Point
        Dim copy_vertices() As Point = CType(m_Screen_Vertices.Clone, Point())
        lowerRight = copy_vertices(3)
        copy_vertices(3) = copy_vertices(2)
        copy_vertices(2) = lowerRight
        Dim result As New List(Of Point)
        For Each item As Point In copy_vertices
            result.Add(New Point(item.X + Location.X, item.Y + Location.Y))
        Next
        result.Add(result(0))
        Return result.ToArray
    End Function
    Public Function GetMyScreenShapeF() As PointF()
        Dim lowerRight As PointF
        Dim copy_vertices() As PointF = CType(m_Screen_VerticesF.Clone, PointF())
        lowerRight = copy_vertices(3)
        copy_vertices(3) = copy_vertices(2)
        copy_vertices(2) = lowerRight
        Dim result As New List(Of PointF)
        For Each item As PointF In copy_vertices
            result.Add(New PointF(item.X + Location.X, item.Y + Location.Y))
        Next
        result.Add(result(0))
        Return result.ToArray
    End Function
    ''' <summary>
    ''' Passes the closed screen outline to ImageFunctions.EnlargePolygon with a value of 10.
    ''' </summary>
    Public Function GetMyControlShape() As Point() Implements IMovable.GetMyControlShape
        Return ImageFunctions.EnlargePolygon(GetMyScreenShape(), 10)
    End Function
    Public Function GetMyControlShapeF() As PointF() Implements IMovable.GetMyControlShapeF
        Return ImageFunctions.EnlargePolygonF(GetMyScreenShapeF(), 10)
    End Function

#Region "LABEL_RENDERING"

    <DllImport("User32", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Reassigning Position recomputes Location from the stored document position at the new scale.
    ''' The resize event then rebuilds the screen bitmap and rotation.
    ''' </summary>
    Private Sub RepositionAndResize() Handles m_Convert.ScreenScaleChange
        Position = Position
        RaiseEvent doLabelResize()
    End Sub
    ''' <summary>
    ''' WM_SETREDRAW with wParam 0 stops the control repainting until Restart sends wParam 1.
    ''' </summary>
    Private Sub Pause()
        SendMessage(Me.Handle, WM_SetRedraw, 0, 0)
        m_Paused = True
    End Sub
    Private Sub Restart()
        SendMessage(Me.Handle, WM_SetRedraw, 1, 0)
        m_Paused = False
        ' Sends the one notification that the paused setters held back.
        UpdateAllProperties()
    End Sub
#Region "MANAGER"
    ''' <summary>
    ''' The optional owner. When it is Nothing, input is processed locally and the z-order and menu
    ''' actions do nothing.
    ''' </summary>
    Private m_Manager As Movables
    Public Function GetManager() As Movables
        Return m_Manager
    End Function
    ''' <summary>
    ''' Leaves the old manager before joining the new one, so the label is never listed in two
    ''' managers. Passing Nothing just detaches it.
    ''' </summary>
    Public Sub SetManager(ByRef newManager As Movables)
        If m_Manager IsNot Nothing Then m_Manager.Remove(Me)
        m_Manager = newManager
        If m_Manager IsNot Nothing Then m_Manager.Add(Me)
    End Sub
    Public Function IsManaged() As Boolean
        If m_Manager Is Nothing Then Return False
        Return True
    End Function
    Public Function GetZOrder() As Integer Implements IMovable.GetZOrder
        If Me.IsManaged Then
            ' The z-order is the label's index in the manager's list.
            Return m_Manager.List.IndexOf(Me)
        Else
            Return MovableDescription.m_Z_Order_Out_Of_Document
        End If
    End Function
    Public Overloads Sub BringToFront() Implements IMovable.BringToFront
        MyBase.BringToFront()
    End Sub
#End Region

    ''' <summary>
    ''' Returns early until MakeOnScreenBuffer has made a screen image, so rotation requests made
    ''' before that point change nothing.
    ''' </summary>
    Private Sub ImageRotation() Handles Me.doLabelRotate
        If m_ResizedToScreenLabelImage Is Nothing Then Return
        m_Screen_Vertices = CType(m_Resized_OnScreen_ImageVertices.Clone, Point())
        ' The float corners are taken from the copy before RectangleRotate is called on it, so
        ' both sets are built from the same upright corners.
        m_Screen_VerticesF = ImageFunctions.RectangleRotateF(m_Screen_Vertices, m_Direction * m_Rotation)
        ImageFunctions.RectangleRotate(m_Screen_Vertices, m_Direction * m_Rotation)
        m_Doc_Vertices = CType(m_Resized_Document_ImageVertices.Clone, Point())
        m_Doc_VerticesF = ImageFunctions.RectangleRotateF(m_Doc_Vertices, m_Direction * m_Rotation)
        ImageFunctions.RectangleRotate(m_Doc_Vertices, m_Direction * m_Rotation)
        If m_RenderedText IsNot Nothing Then m_RenderedText.Dispose()
        ' Draws the scaled text through the rotated screen corners; DrawOnScreen later paints the
        ' result at Location.
        m_RenderedText = ImageFunctions.ImageRender(m_ResizedToScreenLabelImage, m_Screen_Vertices)
        RaiseEvent doLabelPositioning()
    End Sub
    ''' <summary>
    ''' Resizes the control to the rotated box and moves it by half the change in size, so the
    ''' label's centre stays put when it rotates or its text changes.
    ''' </summary>
    Private Sub ImagePositioning() Handles Me.doLabelPositioning
        Dim coords() As Point = ImageFunctions.GetBoundingBox(m_Doc_Vertices)
        ' Takes coords(1) as the box's width and height. Both residues must be read before
        ' SurfaceWidth and SurfaceHeight overwrite m_Width and m_Height. For example, turning a
        ' 400 by 100 box by 90 degrees gives a residue of -150 on X and 150 on Y. The result is
        ' rounded half to even, so 50.5 becomes 50.
        Dim widthresidue As Int32 = CType((coords(1).X - m_Width) / 2, Int32)
        Dim heightresidue As Int32 = CType((coords(1).Y - m_Height) / 2, Int32)
        SurfaceHeight = coords(1).Y
        SurfaceWidth = coords(1).X
        Position = New Point(Position.X - widthresidue, Position.Y - heightresidue)
    End Sub
    ''' <summary>
    ''' Lays out the lines top to bottom in 300 dpi pixels, measures the widest one, fills the text
    ''' path into a new bitmap of that size and then raises the resize stage.
    ''' </summary>
    Private Sub TextRender() Handles Me.doLabelRender
        Dim graph As Graphics
        Dim gpath As New GraphicsPath
        Dim linelen As Int32
        Dim brush As New SolidBrush(m_Color)
        ' Converts the font size to bitmap pixels. The default 10 mm font is about 28.35 pt,
        ' giving 28.35 * 300 / 72, which rounds to 118.
        Dim fontsize As Int32 = Convert.ToInt16(m_Font.SizeInPoints * DocumentResolution / PtPerInch)
        ' Starting one spacing early means the += at the top of the loop puts the first line at
        ' the initial spacing.
        Dim currenty As Int32 = m_InitialLineSpacing - m_LineSpacing
        ' Starts at 10, so the bitmap is never narrower than 10 pixels.
        Dim maxwidth As Int32 = 10
        ' Sized in pixels of the 300 dpi bitmap, so the measure below is in those pixels on every
        ' platform, whatever resolution it reads for the measuring bitmap.
        Dim localfont As New Font(m_Font.FontFamily, fontsize, m_Font.Style, GraphicsUnit.Pixel)
        ' This bitmap serves only to measure text and is disposed right after the loop.
        Dim renderedtext As New Bitmap(1000, 1000)
        renderedtext.SetResolution(DocumentResolution, DocumentResolution)
        Dim renderedtext_Graphics As Graphics = Graphics.FromImage(renderedtext)
        ' A document unit is 1/300 inch and the bitmap is set to 300 dpi, so the measured widths
        ' come out in bitmap pixels.
        renderedtext_Graphics.PageUnit = GraphicsUnit.Document
        For Each item As String In m_Lines
            currenty += m_LineSpacing
            ' Each line is added at x = 0 with its top at currenty. The em size is the pixel size
            ' computed above.
            gpath.AddString(item, localfont.FontFamily, localfont.Style, fontsize, New Point(0, currenty), StringFormat.GenericDefault)
            Dim stringsize As SizeF = renderedtext_Graphics.MeasureString(item, localfont)
            linelen = CType(stringsize.Width, Int32)
            If linelen > maxwidth Then maxwidth = linelen
            ' Moves past the glyph height. The line spacing is added again at the top of the next
            ' pass, only between lines.
            currenty += fontsize
        Next
        renderedtext_Graphics.Dispose()
        renderedtext.Dispose()
        localfont.Dispose()
        ' For the default spacings, one line gives -30 + 30 + 118 + 30 = 148 pixels and two lines
        ' give 296. With no lines the total is 0, which the next check raises to 10.
        currenty += m_FinalLineSpacing
        If currenty < 10 Then currenty = 10
        If m_OriginalLabelImage IsNot Nothing Then m_OriginalLabelImage.Dispose()
        ' The whole text path is painted in one FillPath with the colour brush, onto a bitmap
        ' sized to the widest line and the accumulated height.
        m_OriginalLabelImage = New Bitmap(maxwidth, currenty)
        m_OriginalLabelImage.SetResolution(DocumentResolution, DocumentResolution)
        graph = Graphics.FromImage(m_OriginalLabelImage)
        graph.FillPath(brush, gpath)
        brush.Dispose()
        m_OriginalImage_Doc_Height = m_OriginalLabelImage.Height
        m_OriginalImage_Doc_Width = m_OriginalLabelImage.Width
        graph.Dispose()
        gpath.Dispose()
        RaiseEvent doLabelResize()
    End Sub
    ''' <summary>
    ''' Brings the 300 dpi text bitmap to the screen scale, sets the unrotated corners (upper-left,
    ''' upper-right, lower-left, lower-right) and hands on to the rotation.
    ''' </summary>
    Private Sub MakeOnScreenBuffer()
        ' Math.Max keeps each size at least 1, because a Bitmap cannot be created with a zero
        ' width or height even when the converter rounds a small label down to 0.
        m_OriginalImage_Screen_Width = Math.Max(1, m_Convert.DocumentToScreenPointsX(m_OriginalImage_Doc_Width))
        m_OriginalImage_Screen_Height = Math.Max(1, m_Convert.DocumentToScreenPointsY(m_OriginalImage_Doc_Height))
        If m_ResizedToScreenLabelImage IsNot Nothing Then m_ResizedToScreenLabelImage.Dispose()
        m_ResizedToScreenLabelImage = New Bitmap(m_OriginalLabelImage, m_OriginalImage_Screen_Width, m_OriginalImage_Screen_Height)
        ' The corners are listed upper-left, upper-right, lower-left, lower-right; the index swaps
        ' in GetMyShape and the three-point cut in DrawOnDocument rely on this order.
        m_Resized_OnScreen_ImageVertices = {New Point(0, 0), New Point(m_OriginalImage_Screen_Width, 0), New Point(0, m_OriginalImage_Screen_Height), New Point(m_OriginalImage_Screen_Width, m_OriginalImage_Screen_Height)}
        m_Resized_Document_ImageVertices = {New Point(0, 0), New Point(m_OriginalImage_Doc_Width, 0), New Point(0, m_OriginalImage_Doc_Height), New Point(m_OriginalImage_Doc_Width, m_OriginalImage_Doc_Height)}
        RaiseEvent doLabelRotate()
    End Sub
    Public Sub DrawOnScreen(ByRef drawBuffer As Graphics) Implements IMovable.DrawOnScreen
        ' Draws nothing until the first rotation pass has produced an image.
        If m_RenderedText IsNot Nothing Then
            drawBuffer.DrawImage(m_RenderedText, Me.Location)
        End If
    End Sub
    Public Sub DrawOnDocument(ByRef drawBuffer As Graphics) Implements IMovable.DrawOnDocument
        If m_OriginalLabelImage IsNot Nothing Then
            ' Draws from the unrotated 300 dpi image rather than the screen copy, so output on the
            ' document keeps full resolution.
            Dim Parallellogramma() As Point = GetMyParallelogram()
            ' Keeps the upper-left, upper-right and lower-left corners; those three fix a
            ' parallelogram, and the fourth corner follows from them.
            ReDim Preserve Parallellogramma(2)
            ImageFunctions.DrawImageOnParallelogram(drawBuffer, m_OriginalLabelImage, Parallellogramma)
        End If
    End Sub
#End Region
#Region "INITIALIZE"

    ''' <summary>
    ''' Field initializers have already set m_Font, m_Lines and m_Convert. The render that FontFace
    ''' triggers stops after TextRender because doLabelResize has no handler yet, and the Direction
    ''' assignment returns early in ImageRotation because no screen image exists.
    ''' </summary>
    Public Sub New()
        Me.Cursor = Windows.Forms.Cursors.Hand
        'property defaults
        m_Color = Color.Black
        Me.BackColor = Color.Transparent
        m_Lines = New List(Of String)
        m_Lines.Add("Add Text")
        ' Renders the default "Add Text" line into m_OriginalLabelImage, which MakeOnScreenBuffer
        ' then needs.
        FontFace = New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular, GraphicsUnit.Millimeter)
        InitializeComponent()
        'We'll handle the painting
        SetStyle(ControlStyles.UserPaint, True)
        Direction = DirectionEnum.Clockwise
        m_Convert = MeasureConverter.Instance
        m_Middle = False
        m_Paused = False
        ' Once this handler is attached, every later TextRender flows on into scaling, rotation
        ' and positioning.
        AddHandler doLabelResize, AddressOf MakeOnScreenBuffer
        ' The first render has passed, so the first screen image is made here.
        RaiseEvent doLabelResize()
    End Sub
    ''' <summary>
    ''' Clears the selection first if it points at this label, leaves the manager and then disposes
    ''' the control.
    ''' </summary>
    Public Sub Remove()
        If IsManaged() Then
            If Object.ReferenceEquals(m_Manager.GetSelection, Me) Then m_Manager.Choose(Nothing)
            m_Manager.Remove(Me)
        End If
        Dispose()
    End Sub

#End Region
#Region "MOUSE HANDLING"

    ''' <summary>
    ''' Calls the handler directly without calling the base method, which is what raises MouseWheel,
    ''' so the handler runs once per wheel step.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MovableLabel_MouseWheel(Me, e)
    End Sub
    Private Sub MovableLabel_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If IsManaged() Then m_Manager.Choose(Me)
        If m_Middle Then Return
        Pause()

        ' One wheel notch has a Delta of 120, which gives 5 degrees, and -240 gives -10. The
        ' Rotation setter wraps the total, so 0 - 10 becomes 350.
        Dim delta As Int32 = CType(e.Delta * angularIncrement / 120, Int32)
        Rotation += delta
        ' Repaints the parent while redraw of the label itself is suspended.
        Me.Parent.Refresh()

        Restart()
    End Sub
    ''' <summary>
    ''' A managed label hands the press to the manager together with the cursor's screen position;
    ''' an unmanaged one processes it at once.
    ''' </summary>
    Private Sub Route_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If IsManaged() Then
            m_Manager.RaiseMouseDown(sender, e, Cursor.Position)
        Else
            Process_MouseDown(sender, e)
        End If
    End Sub
    Public Sub Process_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Implements IMovable.Process_MouseDown
        If IsManaged() Then
            ' Selection and focus happen before the button is dispatched, so the arrow keys then
            ' reach this label.
            m_Manager.Choose(Me)
            Me.Focus()
        End If
        Dim where As New Point(e.X, e.Y)
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left : MousePress_Left(where)
            Case Windows.Forms.MouseButtons.Right : MousePress_Right(where)
            Case Windows.Forms.MouseButtons.Middle : MousePress_Middle(where)
        End Select
    End Sub
    Private m_CurrentCursor As Cursor
    Private m_CursorOffset As Point
    Private m_Moving As Boolean
    Private Const angularIncrement As Integer = 5
    Private Const resizerIncrement As Integer = 1
    Private Const KeyMoveIncrement As Integer = 5
    Private Const KeyResizeIncrement As Single = 0.5F
    Private Sub MousePress_Left(ByRef pWhere As Point)
        ' Saves the cursor so MouseRelease_Left can restore it.
        m_CurrentCursor = Me.Cursor
        Me.Cursor = Cursors.SizeAll
        ' The grab point inside the control; Process_MouseMove subtracts it so the same point
        ' stays under the pointer while dragging.
        m_CursorOffset = Me.PointToClient(Cursor.Position)
        m_Moving = True
    End Sub
    Private Sub MousePress_Right(ByRef pWhere As Point)
        ' Opens the context menu at the click point in client coordinates.
        Me.ContextMenuStrip1.Show(Me, pWhere.X, pWhere.Y)
    End Sub
    Private Sub MousePress_Middle(ByRef pWhere As Point)
        m_Middle = True
    End Sub
    ''' <summary>
    ''' Routes the release the same way Route_MouseDown routes the press.
    ''' </summary>
    Private Sub Route_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If IsManaged() Then
            m_Manager.RaiseMouseUp(sender, e, Cursor.Position)
        Else
            Process_MouseUp(sender, e)
        End If
    End Sub
    Public Sub Process_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Implements IMovable.Process_MouseUp
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left : MouseRelease_Left()
            Case Windows.Forms.MouseButtons.Middle : MouseRelease_Middle()
        End Select
    End Sub
    Public Sub MouseRelease_Left()
        ' Ends the drag that MousePress_Left started and restores the saved cursor.
        m_Moving = False
        Me.Cursor = m_CurrentCursor
    End Sub
    Public Sub MouseRelease_Middle()
        m_Middle = False
    End Sub
    Private Sub Route_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If IsManaged() Then
            m_Manager.RaiseMouseMove(sender, e, Cursor.Position)
        Else
            Process_MouseMove(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Acts only during a left-button drag.
    ''' </summary>
    Public Sub Process_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Implements IMovable.Process_MouseMove
        If Not m_Moving Then Return
        Dim DesiredWhere As Point = Me.Parent.PointToClient(Cursor.Position)
        ' With a grab offset of (20, 10) and the pointer at (200, 150) in the parent, the
        ' control's new top-left is (180, 140).
        Dim where As New Point(DesiredWhere.X - m_CursorOffset.X, DesiredWhere.Y - m_CursorOffset.Y)

        ' The label moves only while the pointer is strictly inside the parent's client area;
        ' outside it the label stays where it was last placed.
        If DesiredWhere.X > 0 And DesiredWhere.Y > 0 And DesiredWhere.X < Me.Parent.Width And DesiredWhere.Y < Me.Parent.Height Then
            Pause()
            ' The screen point is converted back to document units, so m_Position always stays the
            ' source of truth.
            Position = New Point(m_Convert.ScreenXToDocumentPoints(where.X), m_Convert.ScreenYToDocumentPoints(where.Y))
            Me.Parent.Refresh()
            Restart()
        End If
    End Sub
    Public Sub MoveRight()
        Pause()
        ' Each key press moves the label 5 document units through Position.
        Position = New Point(Position.X + KeyMoveIncrement, Position.Y)
        Me.Parent.Refresh()
        Restart()
    End Sub
    Public Sub MoveLeft()
        Pause()
        Position = New Point(Position.X - KeyMoveIncrement, Position.Y)
        Me.Parent.Refresh()
        Restart()
    End Sub
    Public Sub MoveDown()
        Pause()
        Position = New Point(Position.X, Position.Y + KeyMoveIncrement)
        Me.Parent.Refresh()
        Restart()
    End Sub
    Public Sub MoveUp()
        Pause()
        Position = New Point(Position.X, Position.Y - KeyMoveIncrement)
        Me.Parent.Refresh()
        Restart()
    End Sub
    Private Sub RotateMore()
        Pause()
        ' Adds 5 degrees. RotateLess subtracts the same amount, and the setter wraps the result
        ' into 0 to 359.
        Rotation += angularIncrement
        Me.Parent.Refresh()
        Restart()
    End Sub
    Private Sub RotateLess()
        Pause()
        Rotation -= angularIncrement
        Me.Parent.Refresh()
        Restart()
    End Sub
    ''' <summary>
    ''' Handles arrow keys for moving, comma and period for rotating and Delete for removal. These
    ''' keys reach this handler because IsInputKey accepts them.
    ''' </summary>
    Public Sub KeyHandler(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        Select Case e.KeyCode
            Case Keys.Left : MoveLeft()
            Case Keys.Right : MoveRight()
            Case Keys.Up : MoveUp()
            Case Keys.Down : MoveDown()
            Case Keys.Oemcomma : RotateLess()
            Case Keys.OemPeriod : RotateMore()
            Case Keys.Delete
                ' The label is removed from its manager only; it is not disposed here, unlike
                ' Remove.
                If Me.IsManaged Then m_Manager.Remove(Me)
        End Select

    End Sub
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' keyData includes modifier bits, so an arrow pressed with Shift or Control does not match
        ' this list and keeps its default handling.
        Dim inputkeys() As Keys = {Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Zoom, Keys.RControlKey, Keys.RShiftKey, Keys.LShiftKey, Keys.LControlKey, Keys.OemPeriod, Keys.Oemcomma, Keys.Z, Keys.A, Keys.Delete}
        If Array.IndexOf(inputkeys, keyData) > -1 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region "ICUSTOMTYPEDEXCRIPTOR"

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Each member passes True or the Type to TypeDescriptor, so the lookup does not come back
        ' through this ICustomTypeDescriptor and cannot recurse.
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me.GetType)
    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me.GetType)
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me.GetType)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me.GetType)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me.GetType)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' The property grid sees only the names allowed by FilterProperties.
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every property value is read from this label itself.
        Return Me
    End Function
    ''' <summary>
    ''' Keeps only the descriptors whose names appear in the list. No descriptor name is Nothing, so
    ''' the Nothing slots match nothing until design mode fills the first few with standard control
    ''' properties.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        Dim names() As String = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "MantieniAspetto", "AltezzaCm", "LarghezzaCm", Nothing, "Rotation", "Direction", "Vertex", "FontFace", "FontColor", "ScalaOrizzontale", "AltezzaPt", "LarghezzaPt", "FromLeftCm", "FromTopCm", "FromLeftPt", "FromTopPt", "LineSpacing", "InitialLineSpacing", "FinalLineSpacing"}
        If Me.DesignMode Then
            names(1) = "Name"
            names(2) = "Width"
            names(3) = "Height"
            names(4) = "Size"
            names(5) = "Location"
            names(6) = "X"
            names(7) = "Y"
        End If

        ' The collection is seeded from a one-slot array that holds Nothing, so its first entry is
        ' that empty slot; RemoveAt(0) at the end drops it.
        Dim desiredproperties(0) As System.ComponentModel.PropertyDescriptor
        Dim modifiedpropertydescriptorcollection As New System.ComponentModel.PropertyDescriptorCollection(desiredproperties)
        For Each propertydescriptor As System.ComponentModel.PropertyDescriptor In pdc
            If Array.IndexOf(Of String)(names, propertydescriptor.Name) > -1 Then
                modifiedpropertydescriptorcollection.Add(propertydescriptor)
            End If

        Next
        modifiedpropertydescriptorcollection.RemoveAt(0)
        Return modifiedpropertydescriptorcollection
    End Function

#End Region

#Region "PROPERTIES_UPDATE"
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with a Nothing property name, the usual sign that all properties
    ''' changed. A managed label then asks its manager to refresh properties, redraw and record the
    ''' change.
    ''' </summary>
    Protected Sub UpdateAllProperties()
        If Not m_Paused Then
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nothing))
            If IsManaged() Then
                m_Manager.PropertiesChanged(Me)
                m_Manager.RaiseRedraw()
                m_Manager.ObjectChanged(Me)
            End If
        End If
    End Sub

#End Region
#Region "Z_ORDER_STUPID_CONTEXT_MENU_STUFF"
    ''' <summary>
    ''' All the menu actions go through the manager, so they do nothing for an unmanaged label.
    ''' </summary>
    Public Sub Menu_Action_MoveToFront() Handles menu_MoveToFront.Click
        If IsManaged() Then m_Manager.MoveUp(Me)
    End Sub
    Public Sub Menu_Action_MoveToBack() Handles menu_MoveToBack.Click
        If IsManaged() Then m_Manager.MoveDown(Me)
    End Sub
    Public Sub Menu_Action_BringToFront() Handles menu_BringToFront.Click
        If IsManaged() Then m_Manager.BringToFront(Me)
    End Sub
    Public Sub Menu_Action_SendToBack() Handles menu_SendToBack.Click
        If IsManaged() Then m_Manager.SendToBack(Me)
    End Sub
    Public Sub Menu_Action_Delete() Handles menu_Delete.Click
        If IsManaged() Then m_Manager.Remove(Me)
    End Sub

#End Region

#Region "SERIALIZZAZIONE E PERSISTENZA"

    ''' <summary>
    ''' Written with every save. The constructor reads the three spacing fields only when the stored
    ''' version is above 1.
    ''' </summary>
    Private Const Version As Int16 = 2
    ''' <summary>
    ''' Stores the lines, style, angle, sense, position, name and spacings. The rendered bitmaps are
    ''' not stored; they are rebuilt on load.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("Version", Version)
        info.AddValue("Text", Me.m_Lines)
        info.AddValue("Font", Me.m_Font)
        info.AddValue("Color", Me.m_Color)
        info.AddValue("Rotation", Me.Rotation)
        info.AddValue("Direction", Me.Direction, GetType(DirectionEnum))
        info.AddValue("Position", Me.Position)
        info.AddValue("Name", Me.Nome)
        info.AddValue("LineSpacing", m_LineSpacing)
        ' The key is spelled the same way when reading below; renaming it in one place only would
        ' make reading fail.
        info.AddValue("IntialLineSpacing", m_InitialLineSpacing)
        info.AddValue("FinalLineSpacing", m_FinalLineSpacing)
    End Sub
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Builds a complete default label first, so any spacing that is not read keeps its
        ' default.
        Me.New()
        Dim localversion As Int16
        ' A stream without a Version entry makes GetInt16 throw, which is treated as version 0.
        Try
            localversion = info.GetInt16("Version")
        Catch ex As Exception
            localversion = 0
        End Try
        ' This is assigned straight to the field, without rendering. The FontFace set below
        ' renders with these lines and spacings, so both must be read before Font.
        Me.m_Lines = CType(info.GetValue("Text", GetType(List(Of String))), List(Of String))
        If localversion > 1 Then
            m_LineSpacing = info.GetInt16("LineSpacing")
            m_InitialLineSpacing = info.GetInt16("IntialLineSpacing")
            m_FinalLineSpacing = info.GetInt16("FinalLineSpacing")
        End If
        ' Setting FontFace triggers the render. FontColor raises doLabelRender too, so the loaded
        ' lines are rendered even if FontFace rejects the stored font.
        Me.FontFace = CType(info.GetValue("Font", GetType(Font)), Font)
        Me.FontColor = CType(info.GetValue("Color", GetType(Color)), Color)
        Me.Rotation = info.GetInt16("Rotation") 'costante per compatibilta' col 1.1... 
        Me.Direction = CType(info.GetValue("Direction", GetType(DirectionEnum)), DirectionEnum)
        ' Position is set after the render chains have shifted it, so the stored top-left is what
        ' remains.
        Me.Position = CType(info.GetValue("Position", Me.Position.GetType), Point)
        Me.Nome = info.GetString("Name")
    End Sub

    ''' <summary>
    ''' Wraps the label itself as the Data of a new DataBlock.
    ''' </summary>
    Public Function GetSerializer() As DataBlock
        Dim result As New DataBlock
        result.Data = Me
        Return result
    End Function

#End Region

End Class
