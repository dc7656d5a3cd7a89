''' <summary>
''' Adapts the shared MeasureConverter to IMeasureConvertible, with centimetres as source and
''' zoomed screen points as target.
''' </summary>
Public Class CentimetersToScreenPoints
    Implements IMeasureConvertible


    Private Shared env_Convert As MeasureConverter = MeasureConverter.Instance

    Public Function TargetUnitToSourceUnitX(ByVal Points As Single) As Single Implements IMeasureConvertible.TargetUnitToSourceUnitX

        ' CInt rounds the points to a whole number first, so 37.6 becomes 38 and gives about
        ' 1.005 cm at 100% zoom.
        Return env_Convert.ScreenPointsXToCentimeters(CInt(Points))

    End Function

    Public Function TargetUnitToSourceUnitY(ByVal Points As Single) As Single Implements IMeasureConvertible.TargetUnitToSourceUnitY

        Return env_Convert.ScreenPointsYToCentimeters(CInt(Points))

    End Function

    Public Function SourceUnitToTargetUnitX(ByVal SourceUnit As Single) As Single Implements IMeasureConvertible.SourceUnitToTargetUnitX

        ' The result is always whole points. For example, 2.5 cm gives 94 at 100% zoom and 189
        ' at 200%.
        Return env_Convert.CentimetersToScreenPointsX(SourceUnit)

    End Function

    Public Function SourceUnitToTargetUnitY(ByVal SourceUnit As Single) As Single Implements IMeasureConvertible.SourceUnitToTargetUnitY

        Return env_Convert.CentimetersToScreenPointsY(SourceUnit)
    End Function

    ''' <summary>
    ''' True because the screen scaling used here already includes screen_Zoom.
    ''' </summary>
    Public Function ReactToScreenZoom() As Boolean Implements IMeasureConvertible.ReactToScreenZoom
        Return True
    End Function
End Class


''' <summary>
''' Adapts the shared MeasureConverter to IMeasureConvertible, with centimetres as source and
''' document points as target.
''' </summary>
Public Class CentimetersToDocPoints
    Implements IMeasureConvertible


    Private Shared env_Convert As MeasureConverter = MeasureConverter.Instance

    Public Function TargetUnitToSourceUnitX(ByVal Points As Single) As Single Implements IMeasureConvertible.TargetUnitToSourceUnitX

        ' X and Y use the same doc_Scaling, so both axes convert identically.
        Return env_Convert.DocumentPointsToCentimeters(CInt(Points))

    End Function

    Public Function TargetUnitToSourceUnitY(ByVal Points As Single) As Single Implements IMeasureConvertible.TargetUnitToSourceUnitY

        Return env_Convert.DocumentPointsToCentimeters(CInt(Points))

    End Function

    Public Function SourceUnitToTargetUnitX(ByVal SourceUnit As Single) As Single Implements IMeasureConvertible.SourceUnitToTargetUnitX

        Return env_Convert.CentimetersToDocumentPoints(SourceUnit)

    End Function

    Public Function SourceUnitToTargetUnitY(ByVal SourceUnit As Single) As Single Implements IMeasureConvertible.SourceUnitToTargetUnitY

        Return env_Convert.CentimetersToDocumentPoints(SourceUnit)
    End Function

    ''' <summary>
    ''' False because doc_Scaling never includes screen_Zoom.
    ''' </summary>
    Public Function ReactToScreenZoom() As Boolean Implements IMeasureConvertible.ReactToScreenZoom
        Return False
    End Function

End Class


'centimeters base, coordinates are screen points dpi-scaled
''' <summary>
''' "my final, overkill" based class, since this is linked with the environment and as such, this measure has conversion properties in it.
''' </summary>
''' <remarks>
''' Deeper project used a baseline scaling required by the specific project and then as a scope of facilities offered a real-time, approximated print scaling relationship.
''' 
''' other Nice Screen Resolutions (ideally I could use this resolution only).
''' 1280 x 800 (widescreen style - often laptop screen)
''' 1440 x 900 (wide screen style - rare)
''' 1680 x 1050 (wide screen style - high end)
''' 1920 x 1080 (wide screen style - rare)
''' 1600 x 1200 (old style, but still popular with board users and professionals)
''' 2560 x 1600 (high end extra wide screen style - rare)
''' '2048 x 1152 (is really overkill)
''' 
''' </remarks>
Public Class MeasureConverter

    Private Const OneInch As Single = 2.54F
    Private Const PointsInInch As Single = 72
    ''' <summary>
    ''' The natural scalings are pixels per centimetre at 100% zoom. The plain scalings are the
    ''' same values multiplied by screen_Zoom / 100, and all screen conversions read only the
    ''' zoomed ones.
    ''' </summary>
    Private screen_NaturalScaling_X As Single
    Private screen_NaturalScaling_Y As Single
    Private screen_Scaling_X As Single
    Private screen_Scaling_Y As Single
    ''' <summary>
    ''' This is a percentage, so 100 means no zoom and 150 gives a factor of 1.5, because "/" is
    ''' floating division.
    ''' </summary>
    Private screen_Zoom As UInt32

    ''' <summary>
    ''' Every screen scale or zoom setter raises ScreenScaleChange and then
    ''' AfterScreenScaleChange, both after the zoomed scalings are updated. DocumentDpi raises
    ''' neither.
    ''' </summary>
    Public Event AfterScreenScaleChange()
    Public Event ScreenScaleChange()

    Private Shared application_measure_converter As MeasureConverter = Nothing

    ''' <summary>
    ''' Pixels per centimetre for the document. It is independent of zoom.
    ''' </summary>
    Dim doc_Scaling As Single

    Public Function CentimetersToScreenPointsX(ByVal p_Centimeters As Single) As Integer
        Return CInt(p_Centimeters * screen_Scaling_X)
    End Function

    Public Function ScreenPointsXToCentimeters(ByVal p_Points As Integer) As Single
        ' If the zoom is 0, the scaling is 0 and this returns Infinity instead of throwing.
        Return p_Points / screen_Scaling_X
    End Function

    Public Function CentimetersToScreenPointsY(ByVal p_Centimeters As Single) As Integer
        Return CInt(p_Centimeters * screen_Scaling_Y)
    End Function

    Public Function ScreenPointsYToCentimeters(ByVal p_Points As Integer) As Single
        Return p_Points / screen_Scaling_Y
    End Function


    Public Function CentimetersToDocumentPoints(ByVal p_Centimeters As Single) As Integer
        Return CInt(p_Centimeters * doc_Scaling)
    End Function

    Public Function DocumentPointsToCentimeters(ByVal p_Points As Integer) As Single

        Return p_Points / doc_Scaling

    End Function

    Public Function ScreenXToDocumentPoints(ByVal p_SPoints As Integer) As Integer

        ' Converts through centimetres. At the defaults, 96 screen points give 2.54 cm, which
        ' gives 300 document points. If the scaling is 0, CInt throws OverflowException.
        Return CInt(p_SPoints / screen_Scaling_X * doc_Scaling)

    End Function

    Public Function DocumentToScreenPointsX(ByVal p_DPoints As Integer) As Integer

        Return CInt(p_DPoints / doc_Scaling * screen_Scaling_X)

    End Function

    Public Function ScreenYToDocumentPoints(ByVal p_SPoints As Integer) As Integer

        Return CInt(p_SPoints / screen_Scaling_Y * doc_Scaling)

    End Function

    Public Function DocumentToScreenPointsY(ByVal p_DPoints As Integer) As Integer

        Return CInt(p_DPoints / doc_Scaling * screen_Scaling_Y)

    End Function

    Public Property ScreenScaleX() As Single
        Get
            Return screen_NaturalScaling_X
        End Get
        Set(ByVal value As Single)
            screen_NaturalScaling_X = value
            ' Only X is recomputed. Y keeps its own natural scaling.
            screen_Scaling_X = screen_NaturalScaling_X * (screen_Zoom / 100)
            RaiseEvent ScreenScaleChange()
            RaiseEvent AfterScreenScaleChange()
        End Set
    End Property

    Public Property ScreenDpiX() As Integer
        Get
            Return CInt(screen_NaturalScaling_X * 2.54)
        End Get
        Set(ByVal value As Integer)
            ' The DPI is turned into pixels per centimetre, so 96 gives 37.795277. The getter
            ' rounds back to 96.
            screen_NaturalScaling_X = value / 2.54
            screen_Scaling_X = screen_NaturalScaling_X * (screen_Zoom / 100)
            RaiseEvent ScreenScaleChange()
            RaiseEvent AfterScreenScaleChange()
        End Set
    End Property

    Public Property ScreenScaleY() As Single
        Get
            Return screen_NaturalScaling_Y
        End Get
        Set(ByVal value As Single)
            screen_NaturalScaling_Y = value
            screen_Scaling_Y = screen_NaturalScaling_Y * (screen_Zoom / 100)
            RaiseEvent ScreenScaleChange()
            RaiseEvent AfterScreenScaleChange()
        End Set
    End Property

    Public Property ScreenDpiY() As Integer
        Get
            Return CInt(screen_NaturalScaling_Y * 2.54)
        End Get
        Set(ByVal value As Integer)
            screen_NaturalScaling_Y = value / 2.54
            screen_Scaling_Y = screen_NaturalScaling_Y * (screen_Zoom / 100)
            RaiseEvent ScreenScaleChange()
            RaiseEvent AfterScreenScaleChange()
        End Set
    End Property

    ''' <summary>
    ''' you need this when you're about to set one or more pictures ad-hoc about the Document_scaling imposed by a Prestampato
    ''' </summary>
    ''' <remarks>
    ''' When you don't get this information you're happy to switch back to DocumentMode = Screen, that by force sets this to 96 instead of a scaling factor which is often way more complex
    ''' 96 was choosen as the official pc screen standard everyone agrees on. 
    ''' </remarks>
    Public Property DocumentDpi() As Integer
        Get
            Return CInt(doc_Scaling * 2.54)
        End Get
        Set(ByVal value As Integer)
            ' For example, 300 gives 118.11024 pixels per centimetre.
            doc_Scaling = value / 2.54
        End Set
    End Property

    Public Property ScreenZoom As ZoomEnum
        Get
            Return CType(screen_Zoom, ZoomEnum)
        End Get
        Set(ByVal value As ZoomEnum)
            ' Both axes are recomputed before the events fire, so handlers never see X and Y
            ' at different zooms.
            screen_Zoom = value
            screen_Scaling_Y = screen_NaturalScaling_Y * (screen_Zoom / 100)
            screen_Scaling_X = screen_NaturalScaling_X * (screen_Zoom / 100)
            RaiseEvent ScreenScaleChange()
            RaiseEvent AfterScreenScaleChange()
        End Set
    End Property

    ReadOnly Property ScreenZoomDpiX() As Integer
        Get
            Return CInt(screen_Scaling_X * 2.54)
        End Get
    End Property

    ReadOnly Property ScreenZoomDpiY() As Integer
        Get
            Return CInt(screen_Scaling_Y * 2.54)
        End Get
    End Property
    ReadOnly Property HundredCmToScreenPointsX() As Integer
        Get
            Return CentimetersToScreenPointsX(100)
        End Get
    End Property

    ReadOnly Property HundredCmToScreenPointsY() As Integer
        Get
            Return CentimetersToScreenPointsY(100)
        End Get
    End Property
    ReadOnly Property HundredCmToDocumentPoints() As Integer
        Get
            Return CentimetersToDocumentPoints(100)
        End Get
    End Property

    ''' <summary>
    ''' For example, 2.54 cm gives 100 and 1 cm gives 39.
    ''' </summary>
    Public Function CentimetersToHundredthOfInch(ByVal p_Centimeters As Single) As Integer
        '2.54 cm = 1 inch = 72 standard points
        Return CInt(p_Centimeters / OneInch * 100)
    End Function

    Private Sub New()
        ' These defaults make ScreenDpiX and ScreenDpiY read 96.
        screen_NaturalScaling_X = 37.795277F
        screen_NaturalScaling_Y = 37.795277F

        screen_Scaling_X = 37.795277F
        screen_Scaling_Y = 37.795277F

        screen_Zoom = 100

        ' With this default, DocumentDpi reads 300.
        doc_Scaling = 118.11024F

    End Sub

    ''' <summary>
    ''' The converter is created on the first call. Every later call returns the same object, so
    ''' the env_Convert fields of both converter classes share its settings.
    ''' </summary>
    Public Shared Function Instance() As MeasureConverter
        If application_measure_converter Is Nothing Then
            application_measure_converter = New MeasureConverter()
        End If
        Return application_measure_converter

    End Function

End Class
