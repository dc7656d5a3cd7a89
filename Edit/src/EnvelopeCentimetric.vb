' Holds one envelope layout measured in centimetres: envelope and flap size, print margins, window
' position, window margins and the window flag. It exposes the editable values to a property grid,
' grouped by category. Each setter writes the protected field inherited from EnvelopeDataProvider
' and then raises Change; setters that alter the outer size raise Resize first, so listeners can
' redraw. Measures come from factory defaults, from another instance through CopyMeasuresFrom, or
' from a serialization stream whose key names must match those written by GetObjectData. AddImage
' and AddLabel create movable elements bound to the Movables container kept in env_Movables.
Imports System.Runtime.Serialization
Imports System.ComponentModel

<Serializable()> _
Partial Public Class EnvelopeCentimetric : Inherits Edit.EnvelopeDataProvider
    Implements ICloneable, ISerializable

    ''' <summary>
    ''' Both delegates take no arguments, so a handler learns only that something changed and must
    ''' read back whatever properties it needs.
    ''' </summary>
    Delegate Sub ResizeEventHandler()
    Delegate Sub ChangeEventHandler()

    ''' <summary>
    ''' Format number written first by GetObjectData; the deserializing constructor overwrites it
    ''' with the number found in the stream, or with 1 when the stream holds none.
    ''' </summary>
    Private Version As Short = 2

    ''' <summary>
    ''' Resize is raised only for front and flap size edits, and always just before Change; Change
    ''' follows every edit, including window, margin and flag edits.
    ''' </summary>
    Event Resize As ResizeEventHandler
    Event Change As ChangeEventHandler

    'data members

    <Category("Envelope dimension (cm)"), DisplayName("Height of envelopes")> _
    Public Property AltezzaFronte() As Single
        Get
            Return Me.front_Height
        End Get
        Set(ByVal Value As Single)
            ' The field is assigned before the events fire, so handlers already read the new
            ' value.
            Me.front_Height = Value
            RaiseEvent Resize()
            RaiseEvent Change()
        End Set
    End Property

    <Category("Envelope dimension (cm)"), DisplayName("Width of the envelopes")> _
    Public Property LarghezzaFronte() As Single
        Get
            Return Me.front_Width
        End Get
        Set(ByVal Value As Single)
            Me.front_Width = Value
            RaiseEvent Resize()
            RaiseEvent Change()
        End Set
    End Property

    ''' <summary>
    ''' Flap height is added to front height in TotalHeightInCentimeters, which is why this setter
    ''' also raises Resize.
    ''' </summary>
    <Category("Envelope dimension (cm)"), DisplayName("Height of flap")> _
    Public Property AltezzaPatella() As Single
        Get
            Return Me.pat_Height
        End Get
        Set(ByVal Value As Single)
            Me.pat_Height = Value
            RaiseEvent Resize()
            RaiseEvent Change()
        End Set
    End Property
    <Category("Envelope dimension (cm)"), DisplayName("Top flap width")> _
    Public Property LarghezzaPatella() As Single
        Get
            Return Me.pat_Width
        End Get
        Set(ByVal Value As Single)
            Me.pat_Width = Value
            RaiseEvent Resize()
            RaiseEvent Change()
        End Set
    End Property

    ''' <summary>
    ''' Window and margin setters raise only Change, since they leave the envelope's outer size
    ''' untouched.
    ''' </summary>
    <Category("Window size (cm)"), DisplayName("Distance down from the top of the envelope")> _
    Public Property MascherinaDaSopra() As Single
        Get
            Return Me.mask_FromTop
        End Get
        Set(ByVal Value As Single)
            Me.mask_FromTop = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window size (cm)"), DisplayName("Distance up from bottom of the envelope")> _
    Public Property MascherinaDaSotto() As Single
        Get
            Return Me.mask_FromBottom
        End Get
        Set(ByVal Value As Single)
            Me.mask_FromBottom = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window size (cm)"), DisplayName("Distance from right hand side")> _
    Public Property MascherinaDaDestra() As Single
        Get
            Return Me.mask_FromRight
        End Get
        Set(ByVal Value As Single)
            Me.mask_FromRight = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window size (cm)"), DisplayName("Distance from left hand side")> _
    Public Property MascherinaDaSinistra() As Single
        Get
            Return Me.mask_FromLeft
        End Get
        Set(ByVal Value As Single)
            Me.mask_FromLeft = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Print margins (cm)"), DisplayName("Top")> _
    Public Property MargineSuperiore() As Single
        Get
            Return Me.margin_Top
        End Get
        Set(ByVal Value As Single)
            Me.margin_Top = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Print margins (cm)"), DisplayName("Bottom")> _
    Public Property MargineInferiore() As Single
        Get
            Return Me.margin_Bottom
        End Get
        Set(ByVal Value As Single)
            Me.margin_Bottom = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Print margins (cm)"), DisplayName("Right hand side")> _
    Public Property MargineDestro() As Single
        Get
            Return Me.margin_Right
        End Get
        Set(ByVal Value As Single)
            Me.margin_Right = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Print margins (cm)"), DisplayName("Left hand side")> _
    Public Property MargineSinistro() As Single
        Get
            Return Me.margin_Left
        End Get
        Set(ByVal Value As Single)
            Me.margin_Left = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window margins (cm)"), DisplayName("From top margin")> _
    Public Property MascherinaMargineSuperiore() As Single
        Get
            Return Me.mask_margin_Top
        End Get
        Set(ByVal Value As Single)
            Me.mask_margin_Top = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window margins (cm)"), DisplayName("From bottom margin")> _
    Public Property MascherinaMargineInferiore() As Single
        Get
            Return Me.mask_margin_Bottom
        End Get
        Set(ByVal Value As Single)
            Me.mask_margin_Bottom = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window margins (cm)"), DisplayName("Right hand side margin")> _
    Public Property MascherinaMargineDestro() As Single
        Get
            Return Me.mask_margin_Right
        End Get
        Set(ByVal Value As Single)
            Me.mask_margin_Right = Value
            RaiseEvent Change()
        End Set
    End Property
    <Category("Window margins (cm)"), DisplayName("Left hand side margin")> _
    Public Property MascherinaMargineSinistro() As Single
        Get
            Return Me.mask_margin_Left
        End Get
        Set(ByVal Value As Single)
            Me.mask_margin_Left = Value
            RaiseEvent Change()
        End Set
    End Property

    ''' <summary>
    ''' Setting this to False leaves the window size and window margin fields as they are.
    ''' </summary>
    <Category("Envelope feature"), DisplayName("With window")> _
    Public Property PossiedeMascherina() As Boolean
        Get
            Return Me.with_mask
        End Get
        Set(ByVal Value As Boolean)
            Me.with_mask = Value
            RaiseEvent Change()
        End Set
    End Property

    ''' <summary>
    ''' Front height plus flap height; with factory defaults that is 10.9 + 4.15 = 15.05 cm.
    ''' Browsable(False) keeps it out of the property grid.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property TotalHeightInCentimeters() As Single
        Get
            Return FrontHeight + PatHeight
        End Get
    End Property

    ''' <summary>
    ''' The front width alone, 23.2 cm with factory defaults; the flap width does not enter it.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property TotalWidthInCentimeters() As Single
        Get
            Return FrontWidth
        End Get
    End Property

    ''' <summary>
    ''' Writes every measure, including the stamp and bottom-left area fields that have no setter in
    ''' this class, straight into the fields, so no event fires per field; Resize and Change are
    ''' raised once at the end.
    ''' </summary>
    Public Sub SetFactoryDefaults()
        Me.front_Height = 10.9
        Me.front_Width = 23.2
        Me.pat_Height = 4.15
        Me.pat_Width = 21
        Me.margin_Top = 0.5
        Me.margin_Bottom = 0.5
        Me.margin_Left = 0.5
        Me.margin_Right = 0.5
        Me.mask_FromBottom = 1.75
        Me.mask_FromLeft = 11.5
        Me.mask_FromRight = 1.7
        Me.mask_FromTop = 9.3
        Me.mask_margin_Bottom = 0.3
        Me.mask_margin_Left = 0.3
        Me.mask_margin_Right = 0.3
        Me.mask_margin_Top = 0.3
        Me.stamp_height = 4
        Me.stamp_width = 7
        Me.bottom_left_area_height = 2.5
        Me.bottom_left_area_width = 9.5
        Me.bottom_reentrance = 1.5
        Me.with_mask = True
        RaiseEvent Resize()
        RaiseEvent Change()
    End Sub

    ''' <summary>
    ''' Copies dimensions, print margins, window size, window margins and the window flag from
    ''' p_Source, reading through its public properties. Passing Nothing resets this instance to
    ''' factory defaults instead. p_Source is passed ByRef but never reassigned.
    ''' </summary>
    Public Sub CopyMeasuresFrom(ByRef p_Source As EnvelopeCentimetric)
        If p_Source IsNot Nothing Then
            'envelope dimensions
            Me.front_Height = p_Source.AltezzaFronte
            Me.front_Width = p_Source.LarghezzaFronte
            Me.pat_Height = p_Source.AltezzaPatella
            Me.pat_Width = p_Source.LarghezzaPatella
            'print margins
            Me.margin_Top = p_Source.MargineSuperiore
            Me.margin_Bottom = p_Source.MargineInferiore
            Me.margin_Left = p_Source.MargineSinistro
            Me.margin_Right = p_Source.MargineDestro
            'window size
            Me.mask_FromBottom = p_Source.MascherinaDaSotto
            Me.mask_FromLeft = p_Source.MascherinaDaSinistra
            Me.mask_FromRight = p_Source.MascherinaDaDestra
            Me.mask_FromTop = p_Source.MascherinaDaSopra
            'window margins
            Me.mask_margin_Bottom = p_Source.MascherinaMargineInferiore
            Me.mask_margin_Left = p_Source.MascherinaMargineSinistro
            Me.mask_margin_Right = p_Source.MascherinaMargineDestro
            Me.mask_margin_Top = p_Source.MascherinaMargineSuperiore
            'has window
            Me.with_mask = p_Source.PossiedeMascherina
            ' Events fire only after all fields are set, so handlers never see a half-copied
            ' layout.
            RaiseEvent Resize()
            RaiseEvent Change()
        Else
            Me.SetFactoryDefaults()
        End If
    End Sub

    ''' <summary>
    ''' Stores the movables container before copying measures; with p_Original set to Nothing the
    ''' new instance takes the factory defaults.
    ''' </summary>
    Public Sub New(ByRef p_Content As Movables, ByRef p_Original As EnvelopeCentimetric)
        MyBase.New()
        Me.env_Movables = p_Content
        Me.CopyMeasuresFrom(p_Original)
    End Sub

    ''' <summary>
    ''' Builds a picture element that shows imageToAdd, gives it a numbered name and attaches it to
    ''' env_Movables through SetManager, then returns it to the caller.
    ''' </summary>
    Public Function AddImage(ByVal imageToAdd As System.Drawing.Bitmap, ByVal imageName As String) As MovablePicture
        Dim element As New MovablePicture
        With element
            .Position = Nothing
            .Source = imageToAdd
            Me.images_count += 1
            ' The counter is increased before the name is built, so the first image added as
            ' "logo" is named "Image 1: logo".
            .Nome = "Image " & Me.images_count.ToString & ": " & imageName
            .SetManager(Me.env_Movables)
            .Position = Nothing
        End With
        Return element
    End Function

    ''' <summary>
    ''' Labels are numbered by their own counter, independent of the image counter: "Text block 1",
    ''' "Text block 2" and so on.
    ''' </summary>
    Public Function AddLabel(ByVal labelName As String) As MovableLabel
        Dim element As New MovableLabel
        With element
            .Position = Nothing
            Me.text_boxes_count += 1
            .Nome = "Text block " & Me.text_boxes_count.ToString
            .SetManager(Me.env_Movables)
            .Position = Nothing
        End With
        Return element
    End Function
    ''' <summary>
    ''' The clone gets a new, empty Movables container, so it shares no elements with this instance;
    ''' its measures are copied through CopyMeasuresFrom.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New EnvelopeCentimetric(New Movables, Me)
    End Function

    ''' <summary>
    ''' Writes Version first, then each field under its own key. The key names and Single types must
    ''' match the reads in the deserializing constructor, and has_mask is read back only when the
    ''' stored Version is above 1.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Version", Me.Version)
        'envelope dimensions
        info.AddValue("pat_Width", Me.pat_Width)
        info.AddValue("pat_Height", Me.pat_Height)
        info.AddValue("front_Width", Me.front_Width)
        info.AddValue("front_Height", Me.front_Height)
        'print margins
        info.AddValue("margin_Top", Me.margin_Top)
        info.AddValue("margin_Bottom", Me.margin_Bottom)
        info.AddValue("margin_Left", Me.margin_Left)
        info.AddValue("margin_Right", Me.margin_Right)
        'window size
        info.AddValue("mask_FromTop", Me.mask_FromTop)
        info.AddValue("mask_FromLeft", Me.mask_FromLeft)
        info.AddValue("mask_FromBottom", Me.mask_FromBottom)
        info.AddValue("mask_FromRight", Me.mask_FromRight)
        'window margins
        info.AddValue("mask_margin_Top", Me.mask_margin_Top)
        info.AddValue("mask_margin_Left", Me.mask_margin_Left)
        info.AddValue("mask_margin_Bottom", Me.mask_margin_Bottom)
        info.AddValue("mask_margin_Right", Me.mask_margin_Right)
        'stamp
        info.AddValue("stamp_width", Me.stamp_width)
        info.AddValue("stamp_height", Me.stamp_height)
        info.AddValue("bottom_reentrance", Me.bottom_reentrance)
        info.AddValue("bottom_left_area_height", Me.bottom_left_area_height)
        info.AddValue("bottom_left_area_width", Me.bottom_left_area_width)
        'has window
        info.AddValue("has_mask", Me.with_mask)
    End Sub

    ''' <summary>
    ''' Runs the parameterless constructor first, then restores fields from info. A stream with no
    ''' Version entry makes GetInt16 throw, and the Catch takes that to mean format 1.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        Me.New()

        Try
            Me.Version = info.GetInt16("Version")
        Catch ex As Exception
            'it's a first version file
            Me.Version = 1 'set the first version
        End Try

        'envelope dimensions
        Me.pat_Width = info.GetSingle("pat_Width")
        ' Every one of these keys must be present, because SerializationInfo.GetSingle throws when
        ' a key is missing; only the Version read is guarded.
        Me.pat_Height = info.GetSingle("pat_Height")
        Me.front_Width = info.GetSingle("front_Width")
        Me.front_Height = info.GetSingle("front_Height")

        'print margins
        Me.margin_Top = info.GetSingle("margin_Top")
        Me.margin_Bottom = info.GetSingle("margin_Bottom")
        Me.margin_Left = info.GetSingle("margin_Left")
        Me.margin_Right = info.GetSingle("margin_Right")

        'window size
        Me.mask_FromTop = info.GetSingle("mask_FromTop")
        Me.mask_FromLeft = info.GetSingle("mask_FromLeft")
        Me.mask_FromBottom = info.GetSingle("mask_FromBottom")
        Me.mask_FromRight = info.GetSingle("mask_FromRight")

        'window margins
        Me.mask_margin_Top = info.GetSingle("mask_margin_Top")
        Me.mask_margin_Left = info.GetSingle("mask_margin_Left")
        Me.mask_margin_Bottom = info.GetSingle("mask_margin_Bottom")
        Me.mask_margin_Right = info.GetSingle("mask_margin_Right")
        'stamp
        Me.stamp_width = info.GetSingle("stamp_width")
        Me.stamp_height = info.GetSingle("stamp_height")
        Me.bottom_reentrance = info.GetSingle("bottom_reentrance")
        Me.bottom_left_area_height = info.GetSingle("bottom_left_area_height")
        Me.bottom_left_area_width = info.GetSingle("bottom_left_area_width")
        'has window
        If Me.Version > 1 Then
            ' Reached only when Version is above 1; a version 1 stream carries no has_mask, so the
            ' Else branch gives it a window.
            Me.with_mask = info.GetBoolean("has_mask")
        Else
            Me.with_mask = True
        End If
        ' Raised once after all fields are restored, in the same order used elsewhere: Resize,
        ' then Change.
        RaiseEvent Resize()
        RaiseEvent Change()
    End Sub

    ''' <summary>
    ''' Wraps this instance in a new DataBlock through its Data member; assigning to the function
    ''' name sets the return value.
    ''' </summary>
    Public Function GetSerializer() As DataBlock
        GetSerializer = New DataBlock
        GetSerializer.Data = Me
    End Function

End Class
