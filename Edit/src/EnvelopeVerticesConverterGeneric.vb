' Converts an envelope's centimetre measures into another unit and derives the sizes the renderers
' ask for. EnvelopeVerticesProvider computes internal, total, half and mask sizes from the
' converted fields it inherits, without caching, so each read reflects the latest conversion.
' EnvelopeVerticesConverterGeneric fills those fields from env_Model through env_Convert in
' ConvertAllMeasures. It reruns the conversion when the model raises Resize or Change, or, for
' zoom-sensitive converters, when the shared MeasureConverter reports a screen scale change, and
' then raises its own events. EnvelopeVerticesConverter(Of T) picks the unit converter by type.
Imports System.ComponentModel

Public Class EnvelopeVerticesProvider
    Inherits EnvelopeDataProvider


#Region "properties"
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property InternalFrontHeight() As Single
        Get
            ' Only the bottom margin falls in the front part; the top margin is subtracted from
            ' the pat in InternalPatHeight. A front of 100 with a bottom margin of 10 gives 90.
            Return front_Height - margin_Bottom
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property InternalPatHeight() As Single
        Get
            Return pat_Height - margin_Top
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property InternalFrontWidth() As Single
        Get
            ' Both side margins apply: a width of 200 with margins 10 and 15 gives 175.
            Return front_Width - margin_Left - margin_Right
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property InternalPatWidth() As Single
        Get
            Return pat_Width - margin_Left - margin_Right
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property TotalHeight() As Single
        Get
            ' Front and pat are stacked, so their heights add, while the total width is the front
            ' width alone and pat_Width plays no part.
            Return front_Height + pat_Height
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property TotalWidth() As Single
        Get
            Return front_Width
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property HalfTotalWidth() As Single
        Get
            ' This is Single division, so an odd width such as 201 gives 100.5.
            Return TotalWidth / 2
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property HalfPatWidth() As Single
        Get
            Return pat_Width / 2
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property HalfInternalPatWidth() As Single
        Get
            Return InternalPatWidth / 2
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property HalfFrontWidth() As Single
        Get
            Return front_Width / 2
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property pat_Y_Limit() As Single
        Get
            Return pat_Height
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property MaskHeight() As Single
        Get
            ' Mask offsets are measured inward from each edge: a total of 300 with 20 from the top
            ' and 30 from the bottom leaves 250.
            Return TotalHeight - mask_FromTop - mask_FromBottom
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property MaskWidth() As Single
        Get
            Return TotalWidth - mask_FromRight - mask_FromLeft
        End Get
    End Property


#End Region

End Class


Public MustInherit Class EnvelopeVerticesConverterGeneric
    Inherits EnvelopeVerticesProvider
    Implements IEnvelopeVerticesConvert
#Region "variables"
    ''' <summary>
    ''' WithEvents makes the Handles clauses below attach to whichever model is assigned, and detach
    ''' from the previous one when it is reassigned.
    ''' </summary>
    Protected WithEvents env_Model As EnvelopeCentimetric
    'zakladajuci koeficient konverzie
    Protected env_Convert As IMeasureConvertible
    ''' <summary>
    ''' Set to the shared MeasureConverter.Instance in the constructor, so every converter hears the
    ''' same screen scale change.
    ''' </summary>
    Protected WithEvents env_ResizeCatcher As MeasureConverter
    'potreba reagovat na prepocet z pohladu zoomu
    Protected ZoomSensible As Boolean

#End Region
#Region "events"
    Public Event Change() Implements IEnvelopeVerticesConvert.Change 'called when something changed
    Public Event Rescale() Implements IEnvelopeVerticesConvert.Rescale 'called when points had to be recomputed for another basemetric
    Public Event Resize() Implements IEnvelopeVerticesConvert.Resize 'called when underlying envelope changes size
    Public Event Update() Implements IEnvelopeVerticesConvert.Update 'called when something has to be recomputed from the program perspective
#End Region
#Region "methods"
#Region "constructors"

    Sub New()
        ' The base constructor runs before the derived one, so this handler is live while
        ' ZoomSensible is still False and the model is unset. A scale change in that window is
        ' ignored.
        Me.env_ResizeCatcher = MeasureConverter.Instance
    End Sub
#End Region

#Region "do events"
    Public Sub DoResize()
        ' Conversion comes first so that handlers read fresh values; handlers then see Update,
        ' then Change, and finally Resize.
        DoChange()
        RaiseEvent Resize()
    End Sub
    Public Sub DoChange()
        ConvertAllMeasures()
        DoUpdate()
        RaiseEvent Change()
    End Sub
    Public Sub DoRescaleOnScreen()
        ' Works like DoChange but raises Rescale instead of Change.
        ConvertAllMeasures()
        DoUpdate()
        RaiseEvent Rescale()
    End Sub
    Public Sub DoUpdate()
        RaiseEvent Update()
    End Sub
#End Region

    'if model gets resized,
    Public Sub EnvelopeResize() Handles env_Model.Resize
        DoResize()
    End Sub
    Public Sub EnvelopeChange() Handles env_Model.Change
        DoChange()
    End Sub
    Public Sub ScreenRescale() Handles env_ResizeCatcher.AfterScreenScaleChange
        ' Only converters whose ReactToScreenZoom was true reconvert on zoom; the others keep
        ' their values.
        If ZoomSensible Then DoRescaleOnScreen()
    End Sub

    Public Shadows ReadOnly Property HasTransparentMask() As Boolean
        Get
            ' Not binds more loosely than =, so this reads Not (value = 0): any nonzero model
            ' value means a transparent mask. Shadows hides the base member of the same name, so
            ' callers typed as the base class get the base version.
            Return Not env_Model.HasTransparentMask = 0
        End Get
    End Property
    ''' <summary>
    ''' These empty hooks are wired by Handles Me.*, and an override in a subclass is the one
    ''' called, so a subclass can react to its own events without adding a handler.
    ''' </summary>
    Public Overridable Sub OnResize() Handles Me.Resize
    End Sub

    Public Overridable Sub OnChange() Handles Me.Change
    End Sub

    Public Overridable Sub OnRescale() Handles Me.Rescale
    End Sub

    Public Overridable Sub OnUpdate() Handles Me.Update
    End Sub

    ''' <summary>
    ''' Every derived field is overwritten from the model. Vertical measures go through the Y
    ''' conversion and horizontal ones through X, since the converter may scale the two axes
    ''' differently. BottomMaskHeight is stored as bottom_reentrance. Both env_Model and env_Convert
    ''' must be set before this runs.
    ''' </summary>
    Public Sub ConvertAllMeasures()
        With Me.env_Model
            front_Height = env_Convert.SourceUnitToTargetUnitY(.FrontHeight)
            front_Width = env_Convert.SourceUnitToTargetUnitX(.FrontWidth)
            pat_Height = env_Convert.SourceUnitToTargetUnitY(.PatHeight)
            pat_Width = env_Convert.SourceUnitToTargetUnitX(.PatWidth)
            margin_Top = env_Convert.SourceUnitToTargetUnitY(.TopMargin)
            margin_Bottom = env_Convert.SourceUnitToTargetUnitY(.BottomMargin)
            margin_Left = env_Convert.SourceUnitToTargetUnitX(.LeftMargin)
            margin_Right = env_Convert.SourceUnitToTargetUnitX(.RightMargin)
            mask_FromTop = env_Convert.SourceUnitToTargetUnitY(.MaskFromTop)
            mask_FromBottom = env_Convert.SourceUnitToTargetUnitY(.MaskFromBottom)

            mask_FromLeft = env_Convert.SourceUnitToTargetUnitX(.MaskFromLeft)
            mask_FromRight = env_Convert.SourceUnitToTargetUnitX(.MaskFromRight)

            mask_margin_Top = env_Convert.SourceUnitToTargetUnitY(.MaskTopMargin)
            mask_margin_Bottom = env_Convert.SourceUnitToTargetUnitY(.MaskBottomMargin)
            mask_margin_Left = env_Convert.SourceUnitToTargetUnitX(.MaskLeftMargin)
            mask_margin_Right = env_Convert.SourceUnitToTargetUnitX(.MaskRightMargin)
            bottom_left_area_height = env_Convert.SourceUnitToTargetUnitY(.BottomLeftBoxHeight)
            bottom_left_area_width = env_Convert.SourceUnitToTargetUnitX(.BottomLeftBoxWidth)
            bottom_reentrance = env_Convert.SourceUnitToTargetUnitY(.BottomMaskHeight)
            stamp_height = env_Convert.SourceUnitToTargetUnitY(.StampHeight)
            stamp_width = env_Convert.SourceUnitToTargetUnitX(.StampWidth)


        End With
    End Sub
#End Region
End Class

Public Class EnvelopeVerticesConverter(Of T As {Class, New, IMeasureConvertible})
    Inherits EnvelopeVerticesConverterGeneric
    Public Sub New(ByVal baseEnvelope As EnvelopeCentimetric)
        ' The order matters: the converter must exist before ZoomSensible is read from it, and the
        ' model is assigned (attaching its Resize and Change handlers) before the first
        ' conversion. That conversion makes every size valid before the object is used. The New
        ' constraint on T is what allows New T here.
        env_Convert = New T
        ZoomSensible = env_Convert.ReactToScreenZoom
        env_Model = baseEnvelope
        ConvertAllMeasures()
    End Sub
End Class
