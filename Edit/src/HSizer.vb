' Paints a double-headed horizontal arrow across the control's full width at mid-height, and
' optionally a text label above its centre, turned by a set angle. Every property setter stores
' its value in a private field and calls Refresh, so the control repaints at once. OnPaint then
' reads all the fields together. The label is drawn only once MeasureFont has been given a font,
' because m_Font starts as Nothing.
#Region " Importazioni "

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
#End Region
Public Class HSizer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private m_PointLength As Int16 = 5
    ''' <summary>
    ''' Pens.Blue is a shared stock pen whose Color and Width cannot be changed, so a clone is kept
    ''' here, because the ArrowColor and ArrowWidth setters modify this pen in place.
    ''' </summary>
    Private m_Pen As Pen = Pens.Blue.Clone
    Private m_Quality As SmoothingMode = SmoothingMode.AntiAlias
    Private m_Measure As String = "Unknown"
    Private m_Font As Font
    Private m_FontColor As Color = Color.Blue
    Private m_Angle As Single = 0

    ''' <summary>
    ''' The Category attributes only group these properties under Metrics or Arrow in the designer's
    ''' property grid.
    ''' </summary>
    <System.ComponentModel.Category("Metrics")> Property StringAngle As Single
        Set(ByVal value As Single)
            Me.m_Angle = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Angle
        End Get
    End Property
    <System.ComponentModel.Category("Metrics")> Property MeasureFont As Font
        Set(ByVal value As Font)
            Me.m_Font = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Font
        End Get
    End Property
    <System.ComponentModel.Category("Metrics")> Property MeasureColor As Color
        Set(ByVal value As Color)
            Me.m_FontColor = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_FontColor
        End Get
    End Property
    <System.ComponentModel.Category("Metrics")> Property Measure As String
        Set(ByVal value As String)
            Me.m_Measure = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Measure
        End Get
    End Property


    <System.ComponentModel.Category("Arrow")> Property ArrowColor As Color
        Set(ByVal value As Color)
            Me.m_Pen.Color = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Pen.Color
        End Get
    End Property
    <System.ComponentModel.Category("Arrow")> Property ArrowWidth As Single
        Set(ByVal value As Single)
            Me.m_Pen.Width = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Pen.Width
        End Get
    End Property
    ''' <summary>
    ''' This is the pixel length of each barb, both across and along the shaft; 0 leaves only the
    ''' straight line.
    ''' </summary>
    <System.ComponentModel.Category("Arrow")> Property ArrowPointsLength As Int16
        Set(ByVal value As Int16)
            Me.m_PointLength = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_PointLength
        End Get
    End Property
    <System.ComponentModel.Category("Arrow")> Property RenderQuality As SmoothingMode
        Set(ByVal value As SmoothingMode)
            Me.m_Quality = value
            Me.Refresh()
        End Set
        Get
            Return Me.m_Quality
        End Get
    End Property
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' DrawLines joins the points in order: a barb, the left tip, the other barb, back to the
        ' tip, along the shaft, then the right head in the same way. With Width 100, Height 20 and
        ' length 5 the points are (5,15), (0,10), (5,5), (0,10), (100,10), (95,15), (100,10),
        ' (95,5), (100,10).
        Dim arrow() As Point = {
            New Point(m_PointLength, (Me.Height / 2) + m_PointLength), New Point(0, (Me.Height / 2)),
            New Point(m_PointLength, (Me.Height / 2) - m_PointLength),
            New Point(0, (Me.Height / 2)),
            New Point(Me.Width, (Me.Height / 2)),
            New Point(Me.Width - m_PointLength, (Me.Height / 2) + m_PointLength),
            New Point(Me.Width, (Me.Height / 2)),
            New Point(Me.Width - m_PointLength, (Me.Height / 2) - m_PointLength),
            New Point(Me.Width, (Me.Height / 2))}

        e.Graphics.SmoothingMode = m_Quality
        e.Graphics.DrawLines(m_Pen, arrow)
        If m_Font IsNot Nothing Then
            Dim halfHeight As Single = (e.Graphics.MeasureString(m_Measure, m_Font).Height / 2)
            Dim halfWidth As Single = (e.Graphics.MeasureString(m_Measure, m_Font).Width / 2)
            ' The three transforms are prepended, so they act on the text in reverse order: it is
            ' moved left by half its width and up by its full height, rotated about that origin,
            ' then moved to the control centre. The text's bottom centre thus sits on the arrow
            ' and turns around that point.
            Dim TheCenterPoint As New PointF(Me.Width / 2, Me.Height / 2)

            ' Traslazione al centro
            e.Graphics.TranslateTransform(TheCenterPoint.X, TheCenterPoint.Y)
            ' Rotazione
            e.Graphics.RotateTransform(m_Angle, MatrixOrder.Prepend)
            ' Ritraslazione
            e.Graphics.TranslateTransform(-halfWidth, -halfHeight * 2, MatrixOrder.Prepend)
            ' Disegno la stringa
            Using MeasureBrush As New SolidBrush(m_FontColor)
                ' The text is drawn at 0,0 because its placement comes wholly from the transform;
                ' ResetTransform afterwards keeps that transform off any later drawing on the same
                ' Graphics.
                e.Graphics.DrawString(m_Measure, m_Font, MeasureBrush, 0, 0)
            End Using
            ' reset del sistema di coordinate
            e.Graphics.ResetTransform()
        End If
    End Sub

End Class
