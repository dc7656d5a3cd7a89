'taketh base measures and producth others



Public Class EnvelopeVerticesFromCentimetersToScreenPoints
    Inherits EnvelopeVerticesConverter(Of CentimetersToScreenPoints)
    ''' <summary>
    ''' Passes the centimetre envelope to the generic base, which creates a
    ''' CentimetersToScreenPoints converter and converts all measures at once.
    ''' </summary>
    Sub New(ByVal baseEnvelope As EnvelopeCentimetric)
        MyBase.new(baseEnvelope)
    End Sub
End Class

''' <summary>
''' Works the same way, with CentimetersToDocPoints as the target.
''' </summary>
Public Class EnvelopeVerticesFromCentimetersToDocumentPoints
    Inherits EnvelopeVerticesConverter(Of CentimetersToDocPoints)
    Sub New(ByVal baseEnvelope As EnvelopeCentimetric)
        MyBase.new(baseEnvelope)
    End Sub
End Class
