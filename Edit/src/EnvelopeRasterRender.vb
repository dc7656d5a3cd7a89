' Gives access to the envelope's size and two rendered images, using the EnvelopeVectorRender held
' in env_Shaper. Height and Width return 0 while no shaper is set. Both images come from
' DrawEnvelopeImageMask and differ only in colours: one is an opaque fill on white, the other a
' half-transparent fill (alpha 128) on a transparent background.
Partial Public Class EnvelopeRasterRender
    Public env_Shaper As EnvelopeVectorRender

    Public showPrimaryOutline As Boolean = True
    Public showSecondaryOutline As Boolean = True
    Public showDelimiter As Boolean = True

#Region "properties"

    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Height() As Integer
        Get
            If env_Shaper Is Nothing Then Return 0
            Return env_Shaper.EnvHeight
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Width() As Integer
        Get
            If env_Shaper Is Nothing Then Return 0
            Return env_Shaper.EnvWidth
        End Get
    End Property


#End Region


#Region "functions"
    Public Function GetEnvelopeImage() As Image
        Return DrawEnvelopeImageMask(Color.FromArgb(255, 128, 64, 128), Color.White)
    End Function
    Public Function GetEnvelopeOverlay() As Image
        Return DrawEnvelopeImageMask(Color.FromArgb(128, 64, 128, 64), Color.Transparent)
    End Function

#End Region
End Class
