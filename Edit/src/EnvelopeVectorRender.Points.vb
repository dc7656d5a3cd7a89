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
    ''' Closes the envelope's shape in the same order: the flap's top edge from flapLeft to
    ''' flapRight at top, its sides running down to the front's top corners at fold, then the front.
    ''' </summary>
    Private Shared Function MakeOutline(ByVal flapLeft As Single, ByVal flapRight As Single, ByVal top As Single, ByVal left As Single, ByVal right As Single, ByVal fold As Single, ByVal bottom As Single) As Point()
        Return New Point() {New Point(flapLeft, top), New Point(left, fold), New Point(left, bottom), New Point(right, bottom), _
                            New Point(right, fold), New Point(flapRight, top), New Point(flapLeft, top)}
    End Function

    ''' <summary>
    ''' The envelope's edge, its flap centred above the front.
    ''' </summary>
    Public Function GetEnvelopePoints() As Point()
        With env_source
            Return MakeOutline(.HalfTotalWidth - .HalfPatWidth, .HalfTotalWidth + .HalfPatWidth, 0, 0, .TotalWidth, .pat_Y_Limit, .TotalHeight)
        End With
    End Function

    ''' <summary>
    ''' The same outline inside the print margins.
    ''' </summary>
    Friend Function GetPrintableAreaPoints() As Point()
        With env_source
            Return MakeOutline(.HalfTotalWidth - .HalfInternalPatWidth, .HalfTotalWidth + .HalfInternalPatWidth, .TopMargin, _
                               .LeftMargin, .LeftMargin + .InternalFrontWidth, .pat_Y_Limit, .pat_Y_Limit + .InternalFrontHeight)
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
