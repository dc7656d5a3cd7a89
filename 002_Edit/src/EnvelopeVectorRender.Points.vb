Partial Public Class EnvelopeVectorRender

    ''' <summary>
    ''' Closes a rectangle in the order GetMaskOuterPoints expects: 0 and 4 top-left, 1
    ''' bottom-left, 2 bottom-right, 3 top-right.
    ''' </summary>
    Private Shared Function MakeRectangle(ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single) As Point()
        Return New Point() {New Point(left, top), New Point(left, bottom), New Point(right, bottom), New Point(right, top), New Point(left, top)}
    End Function

    ''' <summary>
    ''' The window, measured from the top of the flap.
    ''' </summary>
    Public Function GetMaskPoints() As Point()
        With env_source
            Return MakeRectangle(.MaskFromLeft, .MaskFromTop, .TotalWidth - .MaskFromRight, .TotalHeight - .MaskFromBottom)
        End With
    End Function

    ''' <summary>
    ''' The envelope's edge: the flap's top edge centred above the front, its sides running down
    ''' to the front's top corners, then the front.
    ''' </summary>
    Public Function GetEnvelopePoints() As Point()
        With env_source
            Return New Point() {New Point(.HalfTotalWidth - .HalfPatWidth, 0), New Point(0, .pat_Y_Limit), _
                                New Point(0, .TotalHeight), New Point(.TotalWidth, .TotalHeight), _
                                New Point(.TotalWidth, .pat_Y_Limit), New Point(.HalfTotalWidth + .HalfPatWidth, 0), _
                                New Point(.HalfTotalWidth - .HalfPatWidth, 0)}
        End With
    End Function

    ''' <summary>
    ''' The same outline inside the print margins.
    ''' </summary>
    Friend Function GetPrintableAreaPoints() As Point()
        With env_source
            Return New Point() {New Point(.HalfTotalWidth - .HalfInternalPatWidth, .TopMargin), New Point(.LeftMargin, .pat_Y_Limit), _
                                New Point(.LeftMargin, .pat_Y_Limit + .InternalFrontHeight), New Point(.LeftMargin + .InternalFrontWidth, .pat_Y_Limit + .InternalFrontHeight), _
                                New Point(.LeftMargin + .InternalFrontWidth, .pat_Y_Limit), New Point(.HalfTotalWidth + .HalfInternalPatWidth, .TopMargin), _
                                New Point(.HalfTotalWidth - .HalfInternalPatWidth, .TopMargin)}
        End With
    End Function

    ''' <summary>
    ''' The stamp's place, in the front's top-right corner.
    ''' </summary>
    Public Function GetStampAreaPoints() As Point()
        With env_source
            Return MakeRectangle(.TotalWidth - .StampWidth, .pat_Y_Limit, .TotalWidth, .pat_Y_Limit + .StampHeight)
        End With
    End Function

    ''' <summary>
    ''' The area kept free in the front's bottom-left corner.
    ''' </summary>
    Public Function GetBottomAreaPoints() As Point()
        With env_source
            Return MakeRectangle(0, .TotalHeight - .BottomLeftBoxHeight, .BottomLeftBoxWidth, .TotalHeight)
        End With
    End Function

    Friend ReadOnly Property HasWindow() As Boolean
        Get
            Return env_source.HasTransparentMask
        End Get
    End Property

End Class
