' Provides a picture control that the user can place, scale and rotate on a document surface,
' keeping its geometry both in 300-dpi document points and in screen pixels. Setting the image or
' a size fires private events in a chain: measure the image on screen, build a screen-sized copy
' with its corners, rotate those corners and render a buffer, then grow the control to the rotated
' bounding box while keeping its centre. Mouse, wheel and keyboard input change Position, Rotation
' and the scale properties, wrapped in Pause and Restart so repainting and notification happen
' once at the end. When a Movables manager is attached, input is routed through it and every
' change is reported to it. A property grid sees only a filtered set of properties, and the state
' can be serialized and rebuilt.
Option Explicit On

<Serializable()> _
Partial Public Class MovablePicture
    Inherits PictureBox
    Implements System.ComponentModel.ICustomTypeDescriptor
    Implements IMovable
    Implements System.ComponentModel.INotifyPropertyChanged
#Region "Rotation"
    'Demand full image rotation to the object
    Private Event doImageRotate()
#End Region
#Region "Size"
    'tell resizer to measure the image
    Private Event doImageSizeAdaptation()
#End Region
#Region "Position"
    'Tell to update image output jointly with position and vertexarray
    Private Event doImageResize()
#End Region

    ''' <summary>
    ''' Raised by ImageRotation once the rotated corners are known, so that ImagePositioning can
    ''' refit the surface to them.
    ''' </summary>
    Private Event doImagePositioning()

    Public Event Changed As IMovable.ChangedEventHandler Implements IMovable.Changed

    Private Const Version As Short = 1
    ''' <summary>
    ''' Document units are points at this many per inch; every *Doc* and *Pt* value in the class
    ''' uses this scale.
    ''' </summary>
    Private Const DocumentResolution As Integer = 300
    ''' <summary>
    ''' Redraw-toggle window message: sent with wParam 0 by Pause to stop the control repainting,
    ''' and with 1 by Restart to let it repaint again.
    ''' </summary>
    Private Const WM_SetRedraw As Integer = &HB
    ''' <summary>
    ''' Starting scale for both axes, as a fraction rather than a percent, so a new image shows at
    ''' 25% of its measured size.
    ''' </summary>
    Private Const base_Resize As Single = 0.25
    ''' <summary>
    ''' Degrees added per wheel notch or per comma/period key press.
    ''' </summary>
    Private Const angularIncrement As Integer = 5
    ''' <summary>
    ''' Percent of horizontal scale added per wheel notch while the middle button is held.
    ''' </summary>
    Private Const resizerIncrement As Integer = 1
    ''' <summary>
    ''' Document points moved per arrow key press.
    ''' </summary>
    Private Const KeyMoveIncrement As Integer = 5
    ''' <summary>
    ''' Percent of vertical scale added or removed per SizeUp or SizeDown.
    ''' </summary>
    Private Const KeyResizeIncrement As Single = 0.5!

    Private Declare Auto Function SendMessage Lib "User32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean

    ''' <summary>
    ''' While True, UpdateAllProperties does nothing, so a burst of setter calls inside
    ''' Pause/Restart causes no notifications until Restart.
    ''' </summary>
    Private m_Paused As Boolean
    ''' <summary>
    ''' Rotated corners in document points, relative to Position; before rotation the order is
    ''' upper-left, upper-right, lower-left, lower-right.
    ''' </summary>
    Private m_Doc_Vertices(3) As Point 'in pt
    ''' <summary>
    ''' The same rotated corners in screen pixels, relative to the control's Location.
    ''' </summary>
    Private m_Screen_Vertices(3) As Point 'in pt
    ''' <summary>
    ''' Unrotated screen corners of the resized image, rebuilt by ImageResized and copied again on
    ''' every rotation so that rotations never accumulate.
    ''' </summary>
    Private m_Resized_OnScreen_ImageVertices(3) As Point
    ''' <summary>
    ''' Unrotated document corners, kept for the same reason as the screen ones.
    ''' </summary>
    Private m_Resized_Document_ImageVertices(3) As Point

    Private m_OriginalImage As Image 'sorgente
    ''' <summary>
    ''' Copy of the source scaled to its on-screen pixel size; rotation renders from this rather
    ''' than from the full-size source.
    ''' </summary>
    Private m_ResizedImage As Image 'adattata allo schermo
    ''' <summary>
    ''' Rotated rendering drawn by DrawOnScreen; DrawOnDocument draws only when it exists.
    ''' </summary>
    Public m_ImageBuffer As Image 'finale, ruotata
    Private m_CursorPosition As Point
    ''' <summary>
    ''' Screen size of the scaled image in pixels, never below 1 once ImageResized has run.
    ''' </summary>
    Private m_ScaledOnScreenWidth As Integer
    Private m_ScaledOnScreenHeight As Integer
    Private m_ScaledDocWidth As Integer
    Private m_ScaledDocHeight As Integer
    ''' <summary>
    ''' Scale factors are fractions (0.25 means 25%); the Scala* properties expose them as percents.
    ''' </summary>
    Private m_ScaleX As Single
    Private m_ScaleY As Single
    ''' <summary>
    ''' When True, changing one axis's size or scale carries the other axis along with the same
    ''' height-to-width scale ratio.
    ''' </summary>
    Private m_JointScale As Boolean

    ''' <summary>
    ''' True while the middle button is held; the wheel then rescales instead of rotating.
    ''' </summary>
    Private m_Middle As Boolean 'mouse condition
    Private m_Manager As Movables 'manager of images

    Private m_CurrentCursor As Cursor
    ''' <summary>
    ''' Point inside the control where the left button grabbed it, subtracted while dragging so the
    ''' picture does not jump to the cursor.
    ''' </summary>
    Private m_CursorOffset As System.Drawing.Point
    Private m_Moving As Boolean

    ''' <summary>
    ''' Shared converter between document points, centimetres and screen pixels; its
    ''' ScreenScaleChange event triggers RepositionAndResize.
    ''' </summary>
    Private WithEvents m_Convert As MeasureConverter
#Region "Fundamental Properties"
    Private m_Name As String
    Public Property Nome() As String Implements IMovable.Nome
        Get
            Return Me.m_Name
        End Get
        Set(ByVal nuovoNome As String)
            Me.m_Name = nuovoNome
        End Set
    End Property
#End Region
#Region "Local Object Properties"
    Private m_Doc_VerticesF(3) As PointF 'in user native properties
    ''' <summary>
    ''' Width of the control's surface in document points, set to the rotated image's bounding box
    ''' by ImagePositioning.
    ''' </summary>
    Private m_Width As Integer 'whole surface width, pt, 300 dpi
    Private m_Height As Integer 'whole surface height, pt, 300 dpi
    Private m_OriginalImage_Screen_Width As Integer
    Private m_OriginalImage_Screen_Height As Integer
    Private m_OriginalImage_Doc_Width As Integer
    Private m_OriginalImage_Doc_Height As Integer
    ''' <summary>
    ''' Top-left of the control's surface in document points; Location is derived from it.
    ''' </summary>
    Private m_Position As Point 'absolute image position with respect to the surface
    ''' <summary>
    ''' Integer value of DirectionEnum; multiplied by m_Rotation it gives the signed angle passed to
    ''' the rotation routines.
    ''' </summary>
    Private m_Direction As Integer 'Direction of rotation
    ''' <summary>
    ''' Always kept in 0..359 by the Rotation setter.
    ''' </summary>
    Private m_Rotation As Integer 'Rotation
    ''' <summary>
    ''' Rotated screen corners with fractional coordinates, used by the float shape methods.
    ''' </summary>
    Private m_Screen_VerticesF(3) As PointF

#End Region

#Region "Rotation"
    <System.ComponentModel.DisplayName("Sense of rotation"), System.ComponentModel.Category("Rotation")> _
    Public Property Direction() As DirectionEnum Implements IMovable.Direction
        Get
            Return CType(Me.m_Direction, DirectionEnum)
        End Get
        Set(ByVal Ultimo As DirectionEnum)
            ' Raising doImageRotate rerenders from the unrotated corners with the new sign; it
            ' does nothing before an image is loaded.
            Me.m_Direction = CInt(Ultimo)
            RaiseEvent doImageRotate()
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.Category("Rotation"), System.ComponentModel.DisplayName("Angle")> _
    Public Property Rotation() As Integer Implements IMovable.Rotation
        Get
            Return Me.m_Rotation
        End Get
        Set(ByVal Ultimo As Integer)
            ' Normalizes any angle to 0..359: 725 gives 5, and -5 gives -5 Mod 360 = -5, then 360
            ' + -5 = 355.
            Dim angolo As Integer = Ultimo Mod 360
            If angolo < 0 Then
                angolo = 360 + angolo
            End If
            Me.m_Rotation = angolo
            RaiseEvent doImageRotate()
            Me.UpdateAllProperties()
        End Set
    End Property
#End Region

#Region "Position"
    <System.ComponentModel.DisplayName("From top side (pt)"), System.ComponentModel.Category("Position (Points)")> _
    Public Property FromTopPt() As Integer Implements IMovable.FromTopPt
        Get
            Return Me.Position.Y
        End Get
        Set(ByVal Ultimo As Integer)
            ' Going through Position keeps Location in step and notifies listeners; the
            ' UpdateAllProperties after it sends a second notification.
            Me.Position = New Point(Me.Position.X, Ultimo)
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.Category("Position (Points)"), System.ComponentModel.DisplayName("from left side (pt)")> _
    Public Property FromLeftPt() As Integer Implements IMovable.FromLeftPt
        Get
            Return Me.Position.X
        End Get
        Set(ByVal Ultimo As Integer)
            Me.Position = New Point(Ultimo, Me.Position.Y)
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.DisplayName("From the top side (cm)"), System.ComponentModel.Category("Position (Centimeters)")> _
    Public Property FromTopCm() As Single Implements IMovable.FromTopCm
        Get
            Return Me.m_Convert.DocumentPointsToCentimeters(Me.Position.Y)
        End Get
        Set(ByVal Ultimo As Single)
            ' The centimetre value becomes whole document points here, so a cm value set and read
            ' back may differ slightly.
            Me.Position = New Point(Me.Position.X, Me.m_Convert.CentimetersToDocumentPoints(Ultimo))
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.Category("Position (Centimeters)"), System.ComponentModel.DisplayName("From left side (cm)")> _
    Public Property FromLeftCm() As Single Implements IMovable.FromLeftCm
        Get
            Return Me.m_Convert.DocumentPointsToCentimeters(Me.Position.X)
        End Get
        Set(ByVal Ultimo As Single)
            Me.Position = New Point(Me.m_Convert.CentimetersToDocumentPoints(Ultimo), Me.Position.Y)
            Me.UpdateAllProperties()
        End Set
    End Property
#End Region
#Region "Size"
    <System.ComponentModel.DisplayName("Width (pt)"), System.ComponentModel.Category("Dimensions (Points)")> _
    Public Property LarghezzaPt() As Integer Implements IMovable.LarghezzaPt
        Get
            Return Me.m_ScaledDocWidth
        End Get
        Set(ByVal Ultimo As Integer)
            ' Without a source image there is no original size to scale from, so the new width is
            ' ignored.
            If Not (Me.m_OriginalImage Is Nothing) Then
                ' Ratio of the two scales before the change, kept so joint scaling preserves any
                ' existing distortion. Example: scales 0.25 and 0.5, original width 1000, new
                ' width 500: ScaleX becomes 0.5, ratio 2 gives ScaleY 1.0.
                Dim lastRatio As Single = Me.m_ScaleY / Me.m_ScaleX
                ' Widths below 2 points are raised to 2.
                Me.m_ScaledDocWidth = Math.Max(2, Ultimo)
                Me.m_ScaleX = Me.m_ScaledDocWidth / Me.m_OriginalImage_Doc_Width
                If Me.m_JointScale = True Then
                    Me.m_ScaleY = Me.m_ScaleX * lastRatio
                    Me.m_ScaledDocHeight = Math.Max(2, CInt(Me.m_OriginalImage_Doc_Height * Me.m_ScaleY))
                End If
                ' Starts the measure-resize-rotate-position chain; ImageResized then recomputes
                ' the document sizes from the scales.
                RaiseEvent doImageSizeAdaptation()
                Me.UpdateAllProperties()
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Dimensions (Points)"), System.ComponentModel.DisplayName("Height (pt)")> _
    Public Property AltezzaPt() As Integer Implements IMovable.AltezzaPt
        Get
            Return Me.m_ScaledDocHeight
        End Get
        Set(ByVal Ultimo As Integer)
            If Not (Me.m_OriginalImage Is Nothing) Then
                ' Mirror of the width setter: here the ratio is X over Y, so the width follows the
                ' height.
                Dim lastRatio As Single = Me.m_ScaleX / Me.m_ScaleY
                Me.m_ScaledDocHeight = Math.Max(2, Ultimo)
                Me.m_ScaleY = Me.m_ScaledDocHeight / Me.m_OriginalImage_Doc_Height
                If Me.m_JointScale = True Then
                    Me.m_ScaleX = Me.m_ScaleY * lastRatio
                    Me.m_ScaledDocWidth = Math.Max(2, CInt(Me.m_OriginalImage_Doc_Width * Me.m_ScaleX))
                End If
                RaiseEvent doImageSizeAdaptation()
                Me.UpdateAllProperties()
            End If
        End Set
    End Property
    <System.ComponentModel.DisplayName("Width (cm)"), System.ComponentModel.Category("Dimensions (Centimeters)")> _
    Public Property LarghezzaCm() As Single Implements IMovable.LarghezzaCm
        Get
            Return Me.m_Convert.DocumentPointsToCentimeters(Me.m_ScaledDocWidth)
        End Get
        Set(ByVal Ultimo As Single)
            ' The centimetre value is converted before the image check, then used exactly like
            ' LarghezzaPt.
            Dim LarghezzaPunti As Single = Me.m_Convert.CentimetersToDocumentPoints(Ultimo)
            If Not (Me.m_OriginalImage Is Nothing) Then
                Dim lastRatio As Single = Me.m_ScaleY / Me.m_ScaleX
                ' Math.Max on Singles keeps the 2-point minimum before rounding to whole points.
                Me.m_ScaledDocWidth = CInt(Math.Max(2.0!, LarghezzaPunti))
                Me.m_ScaleX = Me.m_ScaledDocWidth / Me.m_OriginalImage_Doc_Width
                If Me.m_JointScale = True Then
                    Me.m_ScaleY = Me.m_ScaleX * lastRatio
                    Me.m_ScaledDocHeight = Math.Max(2, CInt(Me.m_OriginalImage_Doc_Height * Me.m_ScaleY))
                End If
                RaiseEvent doImageSizeAdaptation()
                Me.UpdateAllProperties()
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Dimensions (Centimeters)"), System.ComponentModel.DisplayName("Height (cm)")> _
    Public Property AltezzaCm() As Single Implements IMovable.AltezzaCm
        Get
            Return Me.m_Convert.DocumentPointsToCentimeters(Me.m_ScaledDocHeight)
        End Get
        Set(ByVal Ultimo As Single)
            Dim AltezzaPunti As Single = Me.m_Convert.CentimetersToDocumentPoints(Ultimo)
            If Not (Me.m_OriginalImage Is Nothing) Then
                ' Same ratio-preserving rule as AltezzaPt, starting from centimetres.
                Dim lastRatio As Single = Me.m_ScaleX / Me.m_ScaleY
                Me.m_ScaledDocHeight = CInt(Math.Max(2.0!, AltezzaPunti))
                Me.m_ScaleY = Me.m_ScaledDocHeight / Me.m_OriginalImage_Doc_Height
                If Me.m_JointScale = True Then
                    Me.m_ScaleX = Me.m_ScaleY * lastRatio
                    Me.m_ScaledDocWidth = Math.Max(2, CInt(Me.m_OriginalImage_Doc_Width * Me.m_ScaleX))
                End If
                RaiseEvent doImageSizeAdaptation()
                Me.UpdateAllProperties()
            End If
        End Set
    End Property
#End Region
#Region "Proportions"
    <System.ComponentModel.DisplayName("Horizontal Rescale %"), System.ComponentModel.Category("Proportions")> _
    Public Property ScalaOrizzontale() As Single
        Get
            Return Me.m_ScaleX * 100.0!
        End Get
        Set(ByVal Ultimo As Single)
            ' Ratio taken before the scale changes; with joint scaling ScaleY keeps the same
            ' proportion to the new ScaleX.
            Dim lastRatio As Single = Me.m_ScaleY / Me.m_ScaleX
            ' The percent becomes a fraction with a floor of 0.01, so 50 gives 0.5 and 0 or less
            ' gives 1%.
            Me.m_ScaleX = CSng(Math.Max(0.01, Ultimo / 100.0!))
            If Me.m_JointScale = True Then
                Me.m_ScaleY = Me.m_ScaleX * lastRatio
            End If
            If Not (Me.m_OriginalImage Is Nothing) Then
                ' Sizes are refreshed here for the grid; ImageResized recomputes them again from
                ' the same scales.
                Me.m_ScaledOnScreenHeight = CInt(Me.m_OriginalImage_Screen_Height * Me.m_ScaleY)
                Me.m_ScaledOnScreenWidth = CInt(Me.m_OriginalImage_Screen_Width * Me.m_ScaleX)
                Me.m_ScaledDocHeight = CInt(Me.m_OriginalImage_Doc_Height * Me.m_ScaleY)
                Me.m_ScaledDocWidth = CInt(Me.m_OriginalImage_Doc_Width * Me.m_ScaleX)
            End If
            ' Goes straight to resizing without measuring again, since only the scale changed and
            ' the measured original size still holds.
            RaiseEvent doImageResize()
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.DisplayName("Vertical Rescale %"), System.ComponentModel.Category("Proportions")> _
    Public Property ScalaVerticale() As Single
        Get
            Return Me.m_ScaleY * 100.0!
        End Get
        Set(ByVal Ultimo As Single)
            ' Same as ScalaOrizzontale with the axes swapped: the horizontal scale follows the
            ' vertical one.
            Dim lastRatio As Single = Me.m_ScaleX / Me.m_ScaleY
            Me.m_ScaleY = CSng(Math.Max(0.01, Ultimo / 100.0!))
            If Me.m_JointScale = True Then
                Me.m_ScaleX = Me.m_ScaleY * lastRatio
            End If
            If Not (Me.m_OriginalImage Is Nothing) Then
                Me.m_ScaledOnScreenHeight = CInt(Me.m_OriginalImage_Screen_Height * Me.m_ScaleY)
                Me.m_ScaledOnScreenWidth = CInt(Me.m_OriginalImage_Screen_Width * Me.m_ScaleX)
                Me.m_ScaledDocHeight = CInt(Me.m_OriginalImage_Doc_Height * Me.m_ScaleY)
                Me.m_ScaledDocWidth = CInt(Me.m_OriginalImage_Doc_Width * Me.m_ScaleX)
            End If
            RaiseEvent doImageResize()
            Me.UpdateAllProperties()
        End Set
    End Property
    <System.ComponentModel.Category("Proportions"), System.ComponentModel.DisplayName("Keep Proportions")> _
    Public Property MantieniAspetto() As Boolean
        Get
            Return Me.m_JointScale
        End Get
        Set(ByVal Ultimo As Boolean)
            ' Only switches the rule for later size changes; current scales are left as they are.
            Me.m_JointScale = Ultimo
            Me.UpdateAllProperties()
        End Set
    End Property
#End Region
#Region "Image"
    <System.ComponentModel.Category("Image")> _
    Public ReadOnly Property Vertex() As PointF()
        Get
            ' Corners are shifted by Position and converted to centimetres, so the grid shows
            ' absolute document coordinates.
            Return Me.GetUserReadableCoordinates(Me.m_Doc_VerticesF)
        End Get
    End Property
    <System.ComponentModel.Category("Image")> _
    Public Property Source() As Image
        Get
            Return Me.m_OriginalImage
        End Get
        Set(ByVal Value As Image)
            ' Assigning Nothing leaves the current image and geometry unchanged.
            If Value Is Nothing Then
            Else
                Me.m_OriginalImage = Value

                ' Converts pixels to 300-dpi document units using the image's own resolution, or
                ' the screen's where the image reports none (as Mono does for a JPEG without one).
                ' For example, 600 px at 72 dpi gives 600 * 300 / 72 = 2500.
                Dim horizontalDpi As Single = If(Value.HorizontalResolution > 0, Value.HorizontalResolution, Me.m_Convert.ScreenDpiX)
                ' A resolution of 0 or less falls back to the screen's, so the size still converts
                ' to document points.
                Dim verticalDpi As Single = If(Value.VerticalResolution > 0, Value.VerticalResolution, Me.m_Convert.ScreenDpiY)
                Me.m_OriginalImage_Doc_Height = CInt(Me.m_OriginalImage.Height * DocumentResolution / horizontalDpi)
                Me.m_OriginalImage_Doc_Width = CInt(Me.m_OriginalImage.Width * DocumentResolution / verticalDpi)

                ' Areas of the control outside the rotated image then show what is behind it.
                Me.BackColor = System.Drawing.Color.Transparent
                ' A new image always starts at the surface origin; the serialization constructor
                ' restores Position afterwards for this reason.
                Me.Position = New Point(0, 0)

                ' Builds the screen copy, corners and rendered buffer for the new image through
                ' the event chain.
                RaiseEvent doImageSizeAdaptation()
                Me.UpdateAllProperties()
            End If
        End Set
    End Property
#End Region

    Public Property Position() As Point
        Get
            Return Me.m_Position
        End Get
        Set(ByVal Value As Point)
            Me.m_Position = Value
            ' Location is the same point converted to screen pixels, so dragging and the keys only
            ' need to set Position.
            Me.Location = New Point(Me.m_Convert.DocumentToScreenPointsX(Value.X), Me.m_Convert.DocumentToScreenPointsY(Value.Y))
            Me.UpdateAllProperties()
        End Set
    End Property
    Public Property SurfaceWidth() As Integer
        Get
            Return Me.m_Width
        End Get
        Set(ByVal Value As Integer)
            Me.m_Width = Value
            ' The control's screen width follows the document width through the shared converter.
            Me.Width = Me.m_Convert.DocumentToScreenPointsX(Me.m_Width)
            Me.UpdateAllProperties()
        End Set
    End Property
    Public Property SurfaceHeight() As Integer
        Get
            Return Me.m_Height
        End Get
        Set(ByVal Value As Integer)
            Me.m_Height = Value
            Me.Height = Me.m_Convert.DocumentToScreenPointsY(Me.m_Height)
            Me.UpdateAllProperties()
        End Set
    End Property

#Region "Private property adaptations"
    Private Function GetUserReadableCoordinates(ByVal pVertexArray As PointF()) As PointF()
        Dim lista As New List(Of PointF)
        For Each punto As PointF In pVertexArray
            ' Each corner is relative to Position, so Position is added before converting; the sum
            ' is rounded to whole points first.
            lista.Add(New PointF(Me.m_Convert.DocumentPointsToCentimeters(CInt(punto.X + Me.Position.X)), Me.m_Convert.DocumentPointsToCentimeters(CInt(punto.Y + Me.Position.Y))))
        Next
        Return lista.ToArray()
    End Function
    Private Function GetLocalObjectCoordinates(ByVal pVertexArray As PointF()) As Point()
        Dim lista As New List(Of Point)
        For Each punto As PointF In pVertexArray
            ' Inverse of the offset above: absolute document points minus Position give corners
            ' relative to the surface.
            lista.Add(New Point(CInt(punto.X) - Me.Position.X, CInt(punto.Y) - Me.Position.Y))
        Next
        Return lista.ToArray()
    End Function

    ''' <summary>
    ''' Returns the rotated outline as a closed polygon in absolute document points.
    ''' </summary>
    Public Function GetMyShape() As Point() Implements IMovable.GetMyShape
        ' Works on a copy so swapping corners does not alter the stored order that the other
        ' methods rely on.
        Dim locVertexArray As Point() = CType(Me.m_Doc_Vertices.Clone(), Point())
        Dim lowerRight As Point = locVertexArray(3)
        ' Swapping the last two corners turns storage order (UL, UR, LL, LR) into perimeter order
        ' (UL, UR, LR, LL).
        locVertexArray(3) = locVertexArray(2)
        locVertexArray(2) = lowerRight
        Dim tmpList As New List(Of Point)
        For Each corner As Point In locVertexArray
            tmpList.Add(New Point(corner.X + Me.Position.X, corner.Y + Me.Position.Y))
        Next
        ' Repeating the first corner closes the outline, so the result always has 5 points.
        tmpList.Add(tmpList(0))
        Return tmpList.ToArray()
    End Function
    ''' <summary>
    ''' Float version of GetMyShape built from the fractional rotated corners.
    ''' </summary>
    Public Function GetMyShapeF() As PointF() Implements IMovable.GetMyShapeF
        Dim locVertexArray As PointF() = CType(Me.m_Doc_VerticesF.Clone(), PointF())
        Dim lowerRight As PointF = locVertexArray(3)
        locVertexArray(3) = locVertexArray(2)
        locVertexArray(2) = lowerRight
        Dim tmpList As New List(Of PointF)
        For Each corner As PointF In locVertexArray
            tmpList.Add(New PointF(corner.X + Me.Position.X, corner.Y + Me.Position.Y))
        Next
        tmpList.Add(tmpList(0))
        Return tmpList.ToArray()
    End Function

    ''' <summary>
    ''' Returns the 4 corners in storage order, shifted to absolute document points and not closed.
    ''' </summary>
    Public Function GetMyParallelogram() As Point()

        Dim locVertexArray As Point() = CType(Me.m_Doc_Vertices.Clone(), Point())

        Dim tmpList As New List(Of Point)
        For Each corner As Point In locVertexArray
            tmpList.Add(New Point(corner.X + Me.Position.X, corner.Y + Me.Position.Y))
        Next

        Return tmpList.ToArray()
    End Function

    Public Function GetMyParallelogramF() As PointF()
        Dim locVertexArray As PointF() = CType(Me.m_Doc_VerticesF.Clone(), PointF())
        Dim tmpList As New List(Of PointF)
        For Each corner As PointF In locVertexArray
            tmpList.Add(New PointF(corner.X + Me.Position.X, corner.Y + Me.Position.Y))
        Next
        Return tmpList.ToArray()
    End Function

    ''' <summary>
    ''' Screen outline relative to the parent: corners are shifted by Location rather than Position.
    ''' </summary>
    Public Function GetMyScreenShape() As Point()
        Dim locVertexArray As Point() = CType(Me.m_Screen_Vertices.Clone(), Point())
        Dim lowerRight As Point = locVertexArray(3)
        locVertexArray(3) = locVertexArray(2)
        locVertexArray(2) = lowerRight
        Dim tmpList As New List(Of Point)
        For Each corner As Point In locVertexArray
            tmpList.Add(New Point(corner.X + Me.Location.X, corner.Y + Me.Location.Y))
        Next
        tmpList.Add(tmpList(0))
        Return tmpList.ToArray()
    End Function

    Public Function GetMyScreenShapeF() As PointF()
        Dim locVertexArray As PointF() = CType(Me.m_Screen_VerticesF.Clone(), PointF())
        Dim lowerRight As PointF = locVertexArray(3)
        locVertexArray(3) = locVertexArray(2)
        locVertexArray(2) = lowerRight
        Dim tmpList As New List(Of PointF)
        For Each corner As PointF In locVertexArray
            tmpList.Add(New PointF(corner.X + Me.Location.X, corner.Y + Me.Location.Y))
        Next
        tmpList.Add(tmpList(0))
        Return tmpList.ToArray()
    End Function
    Public Function GetMyControlShape() As Point() Implements IMovable.GetMyControlShape
        ' Widens the screen outline by 10 through ImageFunctions.EnlargePolygon, giving the area
        ' used for the control outline.
        Return ImageFunctions.EnlargePolygon(Me.GetMyScreenShape(), 10)
    End Function
    Public Function GetMyControlShapeF() As PointF() Implements IMovable.GetMyControlShapeF
        Return ImageFunctions.EnlargePolygonF(Me.GetMyScreenShapeF(), 10)
    End Function

    ''' <summary>
    ''' Assigning Position to itself recomputes Location for the new screen scale from the
    ''' unchanged document position. The image, once there is one, is then measured again.
    ''' </summary>
    Private Sub RepositionAndResize() Handles m_Convert.ScreenScaleChange
        Me.Position = Me.Position
        If Not (Me.m_OriginalImage Is Nothing) Then RaiseEvent doImageSizeAdaptation()
    End Sub
#End Region
#Region "Graphic display tools"
    Private Sub Pause()
        ' Stops the control repainting while several properties change; Restart undoes it.
        MovablePicture.SendMessage(Me.Handle, WM_SetRedraw, 0, 0)
        Me.m_Paused = True
    End Sub
    Private Sub Restart()
        MovablePicture.SendMessage(Me.Handle, WM_SetRedraw, 1, 0)
        Me.m_Paused = False
        ' One notification for everything changed while paused.
        Me.UpdateAllProperties()
    End Sub
    Public Function GetManager() As Movables
        Return Me.m_Manager
    End Function
    ''' <summary>
    ''' Detaches from the current manager before attaching to the new one, so the picture never
    ''' stays listed in two managers; passing Nothing simply detaches it.
    ''' </summary>
    Public Sub SetManager(ByRef newManager As Movables)
        If Not (Me.m_Manager Is Nothing) Then
            Me.m_Manager.Remove(Me)
        End If
        Me.m_Manager = newManager
        If Not (Me.m_Manager Is Nothing) Then
            Me.m_Manager.Add(Me)
        End If
    End Sub
    Public Function IsManaged() As Boolean
        If Me.m_Manager Is Nothing Then Return False
        Return True
    End Function

    Public Function GetZOrder() As Integer Implements IMovable.GetZOrder
        If Me.IsManaged() Then
            ' Z order is the picture's index in the manager's list.
            Return Me.m_Manager.List.IndexOf(Me)
        End If
        ' An unmanaged picture reports the manager class's out-of-document value.
        Return MovableDescription.m_Z_Order_Out_Of_Document

    End Function
    ''' <summary>
    ''' Exposes the base BringToFront through IMovable; it only changes stacking among sibling
    ''' controls, not the manager's list.
    ''' </summary>
    Public Shadows Sub BringToFront() Implements IMovable.BringToFront
        MyBase.BringToFront()
    End Sub

    Private Sub ImageRotation() Handles Me.doImageRotate
        ' Nothing is rotated until ImageResized has built the screen copy, which makes the
        ' Direction setter in the constructor harmless.
        If Not (Me.m_ResizedImage Is Nothing) Then
            Me.m_Screen_Vertices = CType(Me.m_Resized_OnScreen_ImageVertices.Clone(), Point())
            ' The float corners are taken from the unrotated copy first; the integer array is then
            ' passed to RectangleRotate itself.
            Me.m_Screen_VerticesF = ImageFunctions.RectangleRotateF(Me.m_Screen_Vertices, Me.m_Direction * Me.m_Rotation)
            ImageFunctions.RectangleRotate(Me.m_Screen_Vertices, Me.m_Direction * Me.m_Rotation)
            Me.m_Doc_Vertices = CType(Me.m_Resized_Document_ImageVertices.Clone(), Point())

            Me.m_Doc_VerticesF = ImageFunctions.RectangleRotateF(Me.m_Doc_Vertices, Me.m_Direction * Me.m_Rotation)
            ImageFunctions.RectangleRotate(Me.m_Doc_Vertices, Me.m_Direction * Me.m_Rotation)
            ' The old buffer is released before it is replaced, since each rotation makes a new
            ' image.
            If Not (Me.m_ImageBuffer Is Nothing) Then Me.m_ImageBuffer.Dispose()
            ' Renders the resized image into a buffer using the rotated screen corners.
            Me.m_ImageBuffer = ImageFunctions.ImageRender(Me.m_ResizedImage, Me.m_Screen_Vertices)
            RaiseEvent doImagePositioning()

        End If
    End Sub
    Private Sub ImagePositioning() Handles Me.doImagePositioning
        ' Bounding box of the rotated document corners; its second point is taken as the new
        ' surface width and height.
        Dim bb As Point() = ImageFunctions.GetBoundingBox(Me.m_Doc_Vertices)
        Dim x As Integer
        Dim y As Integer
        ' Half the growth of the surface on each axis. Example: width 100 becoming 140 gives x =
        ' 20, so Position.X moves left by 20 and the centre stays put.
        x = CInt(((bb(1).X) - Me.m_Width) / 2)
        y = CInt(((bb(1).Y) - Me.m_Height) / 2)
        ' These setters resize the control in screen pixels and each send a notification.
        Me.SurfaceHeight = bb(1).Y
        Me.SurfaceWidth = bb(1).X
        Me.Position = New Point(Me.Position.X - x, Me.Position.Y - y)
    End Sub
    Private Sub ImageMeasure() Handles Me.doImageSizeAdaptation
        ' Converts the original's document size to screen pixels with the current screen scale;
        ' RepositionAndResize reruns this when that scale changes.
        Me.m_OriginalImage_Screen_Height = Me.m_Convert.DocumentToScreenPointsY(Me.m_OriginalImage_Doc_Height)
        Me.m_OriginalImage_Screen_Width = Me.m_Convert.DocumentToScreenPointsX(Me.m_OriginalImage_Doc_Width)
        RaiseEvent doImageResize()
    End Sub
    ''' <summary>
    ''' Scales the measured original to the screen and the document, makes the screen-sized
    ''' copy and its unrotated corners (upper-left, upper-right, lower-left, lower-right), then
    ''' hands on to the rotation.
    ''' </summary>
    Private Sub ImageResized()
        ' Bitmap needs positive sizes, so the on-screen size is kept at least 1 pixel even for
        ' tiny scales.
        Me.m_ScaledOnScreenWidth = Math.Max(1, CInt(Me.m_OriginalImage_Screen_Width * Me.m_ScaleX))
        Me.m_ScaledOnScreenHeight = Math.Max(1, CInt(Me.m_OriginalImage_Screen_Height * Me.m_ScaleY))
        Me.m_ScaledDocWidth = CInt(Me.m_OriginalImage_Doc_Width * Me.m_ScaleX)
        Me.m_ScaledDocHeight = CInt(Me.m_OriginalImage_Doc_Height * Me.m_ScaleY)
        If Not (Me.m_ResizedImage Is Nothing) Then Me.m_ResizedImage.Dispose()
        ' Scaling from the full-size original each time avoids the loss of quality of repeatedly
        ' scaling a scaled copy.
        Me.m_ResizedImage = New Bitmap(Me.m_OriginalImage, Me.m_ScaledOnScreenWidth, Me.m_ScaledOnScreenHeight)
        Me.m_Resized_OnScreen_ImageVertices = New Point() {New Point(0, 0), New Point(Me.m_ScaledOnScreenWidth, 0), New Point(0, Me.m_ScaledOnScreenHeight), New Point(Me.m_ScaledOnScreenWidth, Me.m_ScaledOnScreenHeight)}
        Me.m_Resized_Document_ImageVertices = New Point() {New Point(0, 0), New Point(Me.m_ScaledDocWidth, 0), New Point(0, Me.m_ScaledDocHeight), New Point(Me.m_ScaledDocWidth, Me.m_ScaledDocHeight)}
        RaiseEvent doImageRotate()
    End Sub
    Public Sub DrawOnScreen(ByRef drawBuffer As Graphics) Implements IMovable.DrawOnScreen
        If Not (Me.m_ImageBuffer Is Nothing) Then
            ' The buffer is drawn at the control's Location, so drawBuffer must use the parent's
            ' coordinates.
            drawBuffer.DrawImage(Me.m_ImageBuffer, Me.Location)
        End If
    End Sub
    Public Sub DrawOnDocument(ByRef drawBuffer As Graphics) Implements IMovable.DrawOnDocument
        If Not (Me.m_ImageBuffer Is Nothing) Then
            ' Corners are in absolute document points, so drawBuffer must use 300-dpi document
            ' coordinates.
            Dim vertici As Point() = Me.GetMyParallelogram
            ' Keeps upper-left, upper-right and lower-left, the three corners that fix a
            ' parallelogram.
            ReDim Preserve vertici(2)
            ' Draws the full-size original, not the screen copy, so output keeps the source
            ' resolution.
            ImageFunctions.DrawImageOnParallelogram(drawBuffer, Me.m_OriginalImage, vertici)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty picture; nothing is drawn until Source is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The converter must exist before any property setter runs, because the setters use it.
        Me.m_Convert = MeasureConverter.Instance()
        Me.Cursor = Cursors.Hand
        ReDim Me.m_Doc_Vertices(3)
        ReDim Me.m_Doc_VerticesF(3)
        ReDim Me.m_Screen_Vertices(3)
        ReDim Me.m_Screen_VerticesF(3)

        ReDim Me.m_Resized_OnScreen_ImageVertices(3)
        ReDim Me.m_Resized_Document_ImageVertices(3)

        Me.m_ScaleX = MovablePicture.base_Resize
        Me.m_ScaleY = MovablePicture.base_Resize
        Me.m_JointScale = True
        Me.InitializeComponent()
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' Runs the Direction setter, which raises doImageRotate (a no-op without an image) and
        ' notifies listeners.
        Me.Direction = DirectionEnum.Clockwise
        Me.m_Convert = MeasureConverter.Instance()
        Me.m_Middle = False
        Me.m_Paused = False
        ' doImageResize is wired here by AddHandler rather than Handles; any raise before this
        ' line reaches no handler.
        AddHandler Me.doImageResize, AddressOf Me.ImageResized
    End Sub
#End Region
#Region "Generic object Routines"

    'Rimuove da schermo e toglie dal gestore
    Public Sub Remove()
        If Me.IsManaged() Then
            ' A selected picture is deselected first so the manager does not keep a selection that
            ' is about to be disposed.
            If Object.ReferenceEquals(Me.m_Manager.GetSelection(), Me) Then
                Me.m_Manager.Choose(Nothing)
            End If

            Me.m_Manager.Remove(Me)
            Me.m_Manager.ObjectChanged(Me)
        End If
        ' Disposes the control whether or not it was managed.
        Me.Dispose()
    End Sub
#End Region
#Region "Standard Handlers"
    ''' <summary>
    ''' Calls the handler directly without calling the base method, so the MouseWheel event is not
    ''' raised from this override.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.MovablePicture_MouseWheel(Me, e)
    End Sub

    Private Sub MovablePicture_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseWheel
        ' The wheel selects the picture first, so the manager's selection follows what the user
        ' turns.
        If Me.IsManaged() Then
            Me.m_Manager.Choose(Me)
        End If

        If Me.m_Middle Then

            Me.Pause()
            ' One notch (Delta 120) gives 120 * 1 / 120 = 1 percent of horizontal scale; with
            ' joint scaling the vertical scale follows.
            Dim dOffset As Integer = CInt(e.Delta * MovablePicture.resizerIncrement / 120)

            Me.ScalaOrizzontale = Me.ScalaOrizzontale + dOffset

            If Me.IsManaged() Then
                Me.m_Manager.ObjectChanged(Me)
            End If
            ' Assumes the picture has a parent; the parent repaints while this control's own
            ' redraw is still off.
            Me.Parent.Refresh()
            Me.Restart()
        Else
            Me.Pause()
            ' One notch gives 120 * 5 / 120 = 5 degrees; a negative Delta rotates the other way,
            ' and the Rotation setter wraps the result.
            Dim dOffset As Integer = CInt(e.Delta * MovablePicture.angularIncrement / 120)

            Me.Rotation += dOffset

            If Me.IsManaged() Then
                Me.m_Manager.ObjectChanged(Me)
            End If
            Me.Parent.Refresh()
            Me.Restart()
        End If

    End Sub


    ''' <summary>
    ''' A managed picture hands the event to the manager with the screen cursor position; only an
    ''' unmanaged one processes it itself.
    ''' </summary>
    Private Sub Route_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If Me.IsManaged() Then
            Me.m_Manager.RaiseMouseDown(sender, e, Windows.Forms.Cursor.Position)
        Else
            Me.Process_MouseDown(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Selects and focuses the picture when managed so the keyboard handler reaches it, then
    ''' dispatches by button.
    ''' </summary>
    Public Sub Process_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IMovable.Process_MouseDown
        If Me.IsManaged() Then
            Me.m_Manager.Choose(Me)
            Me.Focus()
        End If

        Dim where As New Point(e.X, e.Y)
        Select Case e.Button
            Case MouseButtons.Left
                Me.MousePress_Left(where)
            Case MouseButtons.Right
                Me.MousePress_Right(where)
            Case MouseButtons.Middle
                Me.MousePress_Middle(where)
        End Select

    End Sub

    Private Sub MousePress_Left(ByRef pWhere As Point)

        Me.m_CurrentCursor = Me.Cursor
        Me.Cursor = Cursors.SizeAll
        ' Cursor position in this control's client coordinates, i.e. where on the picture it was
        ' grabbed.
        Me.m_CursorOffset = Me.PointToClient(Windows.Forms.Cursor.Position)
        Me.m_Moving = True

    End Sub

    Private Sub MousePress_Right(ByRef pWhere As Point)
        ' Opens the context menu at the click point, in this control's coordinates.
        Me.ContextMenuStrip1.Show(Me, pWhere.X, pWhere.Y)
    End Sub

    Private Sub MousePress_Middle(ByRef pWhere As Point)
        Me.m_Middle = True
    End Sub

    Private Sub Route_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        If Me.IsManaged() Then
            Me.m_Manager.RaiseMouseUp(sender, e, Windows.Forms.Cursor.Position)
        Else
            Me.Process_MouseUp(sender, e)
        End If
    End Sub
    Public Sub Process_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IMovable.Process_MouseUp

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.MouseRelease_Left()
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            Me.MouseRelease_Middle()
        End If

    End Sub

    ''' <summary>
    ''' Ends a drag and puts back the cursor saved at the press.
    ''' </summary>
    Public Sub MouseRelease_Left()
        Me.m_Moving = False
        Me.Cursor = Me.m_CurrentCursor
    End Sub
    Public Sub MouseRelease_Middle()
        Me.m_Middle = False
    End Sub

    Private Sub Route_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If Me.IsManaged() Then
            Me.m_Manager.RaiseMouseMove(sender, e, Windows.Forms.Cursor.Position)
        Else
            Me.Process_MouseMove(sender, e)
        End If
    End Sub
    Public Sub Process_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Implements IMovable.Process_MouseMove
        ' Only a left-button drag moves the picture; other moves are ignored.
        If Me.m_Moving Then
            Dim viewside As Point = Me.Parent.PointToClient(Windows.Forms.Cursor.Position)
            ' Subtracting the grab offset gives the new top-left in parent pixels.
            Dim relative As Point = New Point(viewside.X - Me.m_CursorOffset.X, viewside.Y - Me.m_CursorOffset.Y)
            ' Moves are applied only while the cursor is strictly inside the parent, so the
            ' picture cannot be dragged off it.
            If viewside.X > 0 And viewside.Y > 0 And viewside.X < Me.Parent.Width And viewside.Y < Me.Parent.Height Then

                Me.Pause()
                ' Converts the pixel top-left back to document points; Position then recomputes
                ' Location.
                Me.Position = New Point(Me.m_Convert.ScreenXToDocumentPoints(relative.X), Me.m_Convert.ScreenYToDocumentPoints(relative.Y))
                Me.Parent.Refresh()
                Me.Restart()
            End If
            ' The manager is notified on every drag move, even when the cursor was outside the
            ' parent and nothing moved.
            If Me.IsManaged() Then
                Me.m_Manager.ObjectChanged(Me)
            End If
        End If

    End Sub
#End Region
#Region "Modification tools"
    Public Sub MoveRight()
        Me.Pause()
        ' Each arrow press moves 5 document points.
        Me.Position = New Point(Me.Position.X + KeyMoveIncrement, Me.Position.Y)
        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub
    Public Sub MoveLeft()
        Me.Pause()
        Me.Position = New Point(Me.Position.X - KeyMoveIncrement, Me.Position.Y)
        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub
    Public Sub MoveDown()
        Me.Pause()
        Me.Position = New Point(Me.Position.X, Me.Position.Y + KeyMoveIncrement)
        Me.Parent.Refresh()
        If Me.IsManaged() Then

            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub
    Public Sub MoveUp()
        Me.Pause()
        Me.Position = New Point(Me.Position.X, Me.Position.Y - KeyMoveIncrement)
        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub

    Public Sub SizeUp()
        Me.Pause()
        ' With aspect kept, the vertical setter carries the horizontal scale along by itself.
        If Me.MantieniAspetto Then
            Me.ScalaVerticale = Me.ScalaVerticale + KeyResizeIncrement
        Else
            ' Without joint scaling the ratio is reapplied by hand. Example: scales 0.25 and 0.5
            ' give ratio 0.5; vertical 50 becomes 50.5, horizontal 50.5 * 0.5 = 25.25.
            Dim lastRatio As Single = Me.m_ScaleX / Me.m_ScaleY
            Me.ScalaVerticale = Me.ScalaVerticale + KeyResizeIncrement
            Me.ScalaOrizzontale = Me.ScalaVerticale * lastRatio
        End If

        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()


    End Sub
    Public Sub SizeDown()
        Me.Pause()
        If Me.MantieniAspetto Then
            Me.ScalaVerticale = Me.ScalaVerticale - KeyResizeIncrement
        Else
            ' Same ratio-keeping step as SizeUp, with the vertical scale lowered by 0.5; the 1%
            ' floor stops it from reaching zero.
            Dim lastRatio As Single = Me.m_ScaleX / Me.m_ScaleY
            Me.ScalaVerticale = Me.ScalaVerticale - KeyResizeIncrement
            Me.ScalaOrizzontale = Me.ScalaVerticale * lastRatio
        End If

        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub

    Private Sub RotateMore()
        Me.Pause()
        ' The Rotation setter wraps the sum, so 355 + 5 gives 0.
        Me.Rotation += angularIncrement
        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub
    Private Sub RotateLess()
        Me.Pause()
        ' The Rotation setter wraps negative results: 0 - 5 gives 355.
        Me.Rotation -= angularIncrement
        Me.Parent.Refresh()
        If Me.IsManaged() Then
            Me.m_Manager.ObjectChanged(Me)
        End If
        Me.Restart()
    End Sub
    ''' <summary>
    ''' Handles keys in PreviewKeyDown; IsInputKey makes arrows and the other listed keys reach the
    ''' control instead of moving focus.
    ''' </summary>
    Public Sub KeyHandler(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

        Select Case e.KeyCode

            Case Keys.Left
                Me.MoveLeft()
            Case Keys.Right
                Me.MoveRight()
            Case Keys.Up
                Me.MoveUp()
            Case Keys.Down
                Me.MoveDown()
            ' Z or the right Ctrl key enlarges, A or the left Ctrl key shrinks.
            Case Keys.Z, Keys.RControlKey
                Me.SizeUp()
            Case Keys.A, Keys.LControlKey
                Me.SizeDown()
            Case Keys.Oemcomma
                Me.RotateLess()
            Case Keys.OemPeriod
                Me.RotateMore()
            Case Keys.Delete
                ' Delete only removes the picture from its manager; unlike Remove it neither
                ' disposes the control nor clears the selection.
                If Me.IsManaged() Then
                    Me.m_Manager.Remove(Me)
                End If
        End Select
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Keys reported as input keys so the form does not consume them for navigation before the
        ' control sees them.
        Dim tasti As Keys() = New Keys() {Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Zoom, Keys.RControlKey, Keys.RShiftKey, Keys.LShiftKey, Keys.LControlKey, Keys.OemPeriod, Keys.Oemcomma, Keys.Z, Keys.A, Keys.Delete}
        If Array.IndexOf(Of Keys)(tasti, keyData) > -1 Then
            Return True
        End If
        Return False
    End Function
#End Region
#Region "Properties Grid"
    ''' <summary>
    ''' Most ICustomTypeDescriptor members return the type's standard description; only
    ''' GetProperties is customized through FilterProperties.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me.GetType())
    End Function
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me.GetType())
    End Function
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me.GetType())
    End Function
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me.GetType())
    End Function
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me.GetType())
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
        ' The property grid sees only the properties FilterProperties keeps.
        Return Me.FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function


    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties

        Return Me.FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every property belongs to this control itself, so the grid edits this instance.
        Return Me
    End Function

    ''' <summary>
    ''' Builds a new collection holding only the descriptors whose names appear in the keep list.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        'elenco le proprietà che voglio visibili.
        Dim KeepOnly() As String = {"MantieniAspetto", _
                                   "AltezzaCm", _
                                   "LarghezzaCm", _
                                   "Rotation", _
                                   "Direction", _
                                   "Vertex", _
                                   "Source", _
                                   "ScalaVerticale", _
                                   "ScalaOrizzontale", _
                                   "AltezzaPt", _
                                   "LarghezzaPt", _
                                   "FromLeftCm", _
                                   "FromTopCm", _
                                   "FromLeftPt", _
                                   "FromTopPt"}
        'elenco le prororiet del controllo che voglio mantenere visibili, più le mie.
        If Me.DesignMode = True Then
            ' In the designer, basic control properties such as Name, Size and Location are shown
            ' as well.
            KeepOnly = New String() {"Name", "Width", "Height", "Size", "Location", "X", "Y", "MantieniAspetto", "AltezzaCm", "LarghezzaCm", "Rotation", "Direction", "Vertex", "Source", "ScalaVerticale", "ScalaOrizzontale", "AltezzaPt", "LarghezzaPt", "FromLeftPt", "FromTopPt", "FromLeftCm", "FromTopCm"}
        End If
        ' The collection is made from a one-slot array holding Nothing; that slot is removed
        ' before returning.
        Dim descrittore(0) As System.ComponentModel.PropertyDescriptor
        Dim coda As New System.ComponentModel.PropertyDescriptorCollection(descrittore)
        Dim corrente As System.ComponentModel.PropertyDescriptor

        For Each corrente In pdc
            If Array.IndexOf(KeepOnly, corrente.Name) > -1 Then
                coda.Add(corrente)
            End If
        Next
        ' Drops the empty first slot so only the kept descriptors remain.
        coda.RemoveAt(0)
        Return coda
    End Function
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Skipped while paused, so changes made between Pause and Restart produce one notification
    ''' from Restart.
    ''' </summary>
    Protected Sub UpdateAllProperties()
        If Me.m_Paused = False Then
            ' A Nothing property name tells bound listeners that every property may have changed.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nothing))
            If Me.IsManaged() Then
                ' A managed picture also reports the change, its properties and a redraw request
                ' to the manager.
                Me.m_Manager.ObjectChanged(Me)
                Me.m_Manager.PropertiesChanged(Me)
                Me.m_Manager.RaiseRedraw()
            End If
        End If
    End Sub
#End Region
#Region "Menu"

    ''' <summary>
    ''' Moves the picture one step up in the manager's order; an unmanaged picture ignores the menu.
    ''' </summary>
    Public Sub Menu_Action_MoveToFront() Handles menu_MoveToFront.Click
        If Me.IsManaged() Then
            Me.m_Manager.MoveUp(Me)
        End If

    End Sub
    Public Sub Menu_Action_MoveToBack() Handles menu_MoveToBack.Click
        If Me.IsManaged() Then
            Me.m_Manager.MoveDown(Me)
        End If
    End Sub
    Public Sub Menu_Action_BringToFront() Handles menu_BringToFront.Click
        If Me.IsManaged() Then
            Me.m_Manager.BringToFront(Me)
        End If
    End Sub
    Public Sub Menu_Action_SendToBack() Handles menu_SendToBack.Click
        If Me.IsManaged() Then
            Me.m_Manager.SendToBack(Me)
        End If
    End Sub

    ''' <summary>
    ''' Like the Delete key: the picture leaves the manager but is not disposed here.
    ''' </summary>
    Public Sub Menu_Action_Delete() Handles menu_Delete.Click
        If Me.IsManaged() Then
            Me.m_Manager.Remove(Me)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Stores what the constructor below needs to rebuild the picture: the image, scaling mode,
    ''' sizes, angle, direction, position and name.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Version", Version)
        info.AddValue("OriginalImage", Me.m_OriginalImage)
        info.AddValue("JointScale", Me.m_JointScale)
        ' Sizes are stored in document points rather than scales, so they do not depend on the
        ' screen scale at save time.
        info.AddValue("AltezzaPt", Me.AltezzaPt)
        info.AddValue("LarghezzaPt", Me.LarghezzaPt)
        info.AddValue("Rotation", Me.Rotation)
        info.AddValue("Direction", Me.Direction, GetType(DirectionEnum))
        info.AddValue("Position", Me.Position)
        info.AddValue("Name", Me.Nome)
    End Sub


    ''' <summary>
    ''' Rebuilds a picture from stored values, restoring them in an order that keeps each one from
    ''' disturbing the next.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        Me.New()
        ' Setting Source measures the image and resets Position to the origin.
        Me.Source = CType(info.GetValue("OriginalImage", GetType(Image)), Image)

        ' Joint scaling is off while the sizes are restored, so each setter changes only its own
        ' axis.
        Me.m_JointScale = False
        Me.AltezzaPt = info.GetInt16("AltezzaPt")
        Me.LarghezzaPt = info.GetInt16("LarghezzaPt")
        ' The stored scaling mode is restored only after both sizes are in place.
        Me.m_JointScale = info.GetBoolean("JointScale")
        Me.Rotation = info.GetInt16("Rotation")
        Me.Direction = CType(info.GetValue("Direction", GetType(DirectionEnum)), DirectionEnum)
        ' Position is restored last, after the image and rotation steps that move or reset it.
        Me.Position = CType(info.GetValue("Position", Me.Position.GetType), Point)
        Me.Nome = info.GetString("Name")
    End Sub

    ''' <summary>
    ''' Wraps this picture in a DataBlock by setting its Data field to the picture itself.
    ''' </summary>
    Public Function GetSerializer() As DataBlock
        Dim ritorno As New DataBlock
        ritorno.Data = Me
        Return ritorno
    End Function
End Class
