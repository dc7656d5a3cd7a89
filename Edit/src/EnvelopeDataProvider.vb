' Base class that stores every envelope measure as a protected Single field, together with the
' window flag, the element counters and the Movables container. Derived classes write the fields
' directly, while outside code reads them through read-only properties. As a Component it can be
' placed in a designer container. Each property here carries Browsable(False), which hides it from
' a property grid and leaves the editable grid properties to the derived class.
Imports System.ComponentModel

Public Class EnvelopeDataProvider
    Inherits System.ComponentModel.Component

    'envelope dimensions
    'If you plan to change the datatype from Single you must change
    'accordingly the serialization procedure
    Protected pat_Width As Single
    Protected pat_Height As Single
    Protected front_Width As Single
    Protected front_Height As Single

    'print margins
    Protected margin_Top As Single
    Protected margin_Bottom As Single
    Protected margin_Left As Single
    Protected margin_Right As Single

    'window size
    Protected mask_FromTop As Single
    Protected mask_FromLeft As Single
    Protected mask_FromBottom As Single
    Protected mask_FromRight As Single

    'window margins
    Protected mask_margin_Top As Single
    Protected mask_margin_Left As Single
    Protected mask_margin_Bottom As Single
    Protected mask_margin_Right As Single

    'areas
    Protected stamp_width As Single
    ''' <summary>
    ''' No property in this class sets the stamp and bottom-left area sizes; derived code writes
    ''' these fields directly.
    ''' </summary>
    Protected stamp_height As Single
    Protected bottom_reentrance As Single
    Protected bottom_left_area_height As Single
    Protected bottom_left_area_width As Single

    'has window
    Protected with_mask As Boolean

    ''' <summary>
    ''' Both counters start at 0 and are increased before use, so the first name gets number 1.
    ''' GetObjectData does not write them, so a deserialized envelope starts numbering afresh.
    ''' </summary>
    Protected images_count As UInt32 = 0 'currently inserted elements
    Protected text_boxes_count As UInt32 = 0 'currently inserted elements

    ''' <summary>
    ''' WithEvents lets this class or a derived class handle the container's events with Handles
    ''' clauses. The same object is returned by GetMovables and is passed to each new element
    ''' through SetManager.
    ''' </summary>
    Protected WithEvents env_Movables As Movables 'the image container

    ''' <summary>
    ''' Only FormatName reads or writes this field, and it is not among the values GetObjectData
    ''' saves.
    ''' </summary>
    Private format_Name As String

    ''' <summary>
    ''' Returns the container itself, so a caller that changes it changes this envelope's elements.
    ''' </summary>
    Public Function GetMovables() As Movables
        Return Me.env_Movables
    End Function

    'public access to data members
    <Browsable(False)> Public Property FormatName() As String
        Get
            Return Me.format_Name
        End Get
        Set(ByVal value As String)
            Me.format_Name = value
        End Set
    End Property

    ''' <summary>
    ''' These accessors expose the protected fields read-only; edits go through the derived class's
    ''' grid properties so the change events fire.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property FrontWidth() As Single
        Get
            Return Me.front_Width
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property FrontHeight() As Single
        Get
            Return Me.front_Height
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property PatWidth() As Single
        Get
            Return Me.pat_Width
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property PatHeight() As Single
        Get
            Return Me.pat_Height
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TopMargin() As Single
        Get
            Return Me.margin_Top
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property BottomMargin() As Single
        Get
            Return Me.margin_Bottom
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property RightMargin() As Single
        Get
            Return Me.margin_Right
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property LeftMargin() As Single
        Get
            Return Me.margin_Left
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskFromTop() As Single
        Get
            Return Me.mask_FromTop
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskFromBottom() As Single
        Get
            Return Me.mask_FromBottom
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskFromRight() As Single
        Get
            Return Me.mask_FromRight
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskFromLeft() As Single
        Get
            Return Me.mask_FromLeft
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskTopMargin() As Single
        Get
            Return Me.mask_margin_Top
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskBottomMargin() As Single
        Get
            Return Me.mask_margin_Bottom
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskRightMargin() As Single
        Get
            Return Me.mask_margin_Right
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MaskLeftMargin() As Single
        Get
            Return Me.mask_margin_Left
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property StampWidth() As Single
        Get
            Return Me.stamp_width
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property StampHeight() As Single
        Get
            Return Me.stamp_height
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property BottomLeftBoxWidth() As Single
        Get
            Return Me.bottom_left_area_width
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property BottomLeftBoxHeight() As Single
        Get
            Return Me.bottom_left_area_height
        End Get
    End Property

    ''' <summary>
    ''' Returns bottom_reentrance, which is 1.5 cm under the derived class's factory defaults.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property BottomMaskHeight() As Single
        Get
            Return Me.bottom_reentrance
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property HasTransparentMask() As Single
        Get
            Return Me.with_mask
        End Get
    End Property


End Class
