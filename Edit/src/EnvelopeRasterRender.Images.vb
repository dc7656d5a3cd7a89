Imports System.Drawing.Drawing2D

Partial Public Class EnvelopeRasterRender

    ''' <summary>
    ''' Every place where nothing may print is painted maskColor: outside the envelope, the print
    ''' margins and the shaper's inner parts (window, bottom and stamp areas as its flags say).
    ''' The printable rest is backColor; a transparent backColor stays transparent.
    ''' </summary>
    Public Function DrawEnvelopeImageMask(ByVal maskColor As Color, ByVal backColor As Color) As Image
        Dim image As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
        Using g As Graphics = Graphics.FromImage(image), forbidden As GraphicsPath = env_Shaper.GetInnerPartsPath, _
              maskBrush As New SolidBrush(maskColor), backBrush As New SolidBrush(backColor)
            g.Clear(maskColor)
            ' Copied, not blended, so that a transparent backColor clears the printable area.
            g.CompositingMode = CompositingMode.SourceCopy
            g.FillPolygon(backBrush, env_Shaper.GetPrintableAreaPoints)
            g.FillPath(maskBrush, forbidden)
        End Using
        Return image
    End Function

    ''' <summary>
    ''' Transparent, with the envelope's edge, the window's edges and the fold between flap and
    ''' front drawn as the show* fields say.
    ''' </summary>
    Public Function GetEnvelopeOutline() As Image
        Dim image As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
        Using g As Graphics = Graphics.FromImage(image)
            ' Lines on the far edges are pulled one pixel in, so they stay inside the image.
            g.ScaleTransform((image.Width - 1) / image.Width, (image.Height - 1) / image.Height)
            Dim edge As Point() = env_Shaper.GetEnvelopePoints
            If showPrimaryOutline Then g.DrawLines(Pens.Black, edge)
            If showSecondaryOutline AndAlso env_Shaper.HasWindow Then
                g.DrawLines(Pens.DimGray, env_Shaper.GetMaskAreaPoints)
                g.DrawLines(Pens.DarkGray, env_Shaper.GetMaskOuterAreaPoints)
            End If
            If showDelimiter Then
                Using dashed As New Pen(Color.Gray)
                    dashed.DashStyle = DashStyle.Dash
                    g.DrawLine(dashed, edge(1), edge(4))
                End Using
            End If
        End Using
        Return image
    End Function

End Class
