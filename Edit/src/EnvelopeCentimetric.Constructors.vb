Partial Public Class EnvelopeCentimetric

    ''' <summary>
    ''' Factory measures, with a container of its own for the elements.
    ''' </summary>
    Public Sub New()
        Me.New(New Movables, Nothing)
    End Sub

    ''' <summary>
    ''' Factory measures, holding the elements of p_Content.
    ''' </summary>
    Public Sub New(ByRef p_Content As Movables)
        Me.New(p_Content, Nothing)
    End Sub

End Class
