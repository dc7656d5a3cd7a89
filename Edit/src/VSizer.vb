' Paints a vertical double-headed arrow down the middle of the control over its full height, with
' an optional caption rotated about the center. Each property setter stores its value and calls
' Refresh. OnPaint reads all fields at paint time, so every change shows at once. The caption is
' drawn only after MeasureFont is set, because m_Font starts as Nothing.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms

Public Class VSizer
    ''' <summary>
    ''' Length in pixels of each arrowhead arm, both across and along the shaft; with 5, the outer
    ''' points of a head sit 5 pixels from the tip on each side.
    ''' </summary>
    Private m_PointLength As Int16 = 5

    ''' <summary>
    ''' Cloned because the shared Pens.Blue instance cannot be modified; the clone lets ArrowColor
    ''' and ArrowWidth change this pen in place.
    ''' </summary>
    Private m_Pen As Pen = CType(Pens.Blue.Clone(), Pen)
    Private m_Quality As SmoothingMode = SmoothingMode.AntiAlias

    ' Metrics (Alfa)
    Private m_Measure As String = "Unknown"
    Private m_Font As Font
    Private m_FontColor As Color = Color.Blue
    ''' <summary>
    ''' Caption rotation in degrees, passed to RotateTransform; the default of -90 turns the text to
    ''' read from bottom to top.
    ''' </summary>
    Private m_Angle As Single = -90

#Region "Properties"

    <System.ComponentModel.Category("Metrics")> _
  Public Property StringAngle() As Single
        Get
            Return m_Angle
        End Get
        Set(ByVal Value As Single)
            m_Angle = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Metrics")> _
          Public Property MeasureFont() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As Font)
            m_Font = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Metrics")> _
      Public Property MeasureColor() As Color
        Get
            Return m_FontColor
        End Get
        Set(ByVal Value As Color)
            m_FontColor = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Metrics")> _
    Public Property Measure() As String
        Get
            Return m_Measure
        End Get
        Set(ByVal Value As String)
            m_Measure = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Arrow")> _
  Public Property ArrowColor() As Color
        Get
            Return m_Pen.Color
        End Get
        Set(ByVal Value As Color)
            m_Pen.Color = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Arrow")> _
    Public Property ArrowWidth() As Single
        Get
            Return m_Pen.Width
        End Get
        Set(ByVal Value As Single)
            m_Pen.Width = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Arrow")> _
      Public Property ArrowPointsLength() As Int16
        Get
            Return m_PointLength
        End Get
        Set(ByVal Value As Int16)
            m_PointLength = Value
            Me.Refresh()
        End Set
    End Property

    <System.ComponentModel.Category("Arrow")> _
  Public Property RenderQuality() As SmoothingMode
        Get
            Return m_Quality
        End Get
        Set(ByVal Value As SmoothingMode)
            m_Quality = Value
            Me.Refresh()
        End Set
    End Property
#End Region

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' One polyline draws the top head, then the shaft, then the bottom head, returning to each
        ' tip so the arms join the shaft. With Width 20 and length 5, the top points are (15,5),
        ' (10,0) and (5,5).
        Dim arrow() As Point = {New Point(CInt(Me.Width / 2 + m_PointLength), m_PointLength), _
                      New Point(CInt(Me.Width / 2), 0), _
                      New Point(CInt(Me.Width / 2 - m_PointLength), m_PointLength), _
                      New Point(CInt(Me.Width / 2), 0), _
                      New Point(CInt(Me.Width / 2), Me.Height), _
                      New Point(CInt(Me.Width / 2 + m_PointLength), Me.Height - m_PointLength), _
                      New Point(CInt(Me.Width / 2), Me.Height), _
                      New Point(CInt(Me.Width / 2 - m_PointLength), Me.Height - m_PointLength), _
                      New Point(CInt(Me.Width / 2), Me.Height)}

        e.Graphics.SmoothingMode = m_Quality
        e.Graphics.DrawLines(m_Pen, arrow)

        ' ========================================================
        ' Measure the size of the text you wish to draw.
        If m_Font IsNot Nothing Then
            Dim halfHeight As Single = e.Graphics.MeasureString(m_Measure, m_Font).Height / 2
            Dim halfWidth As Single = e.Graphics.MeasureString(m_Measure, m_Font).Width / 2
            ' The origin moves to the control's center, and the rotation and offset are prepended
            ' so they apply in the text's rotated frame. Offsetting by minus twice the half height
            ' puts the text's lower edge on the center. At -90 the caption therefore sits just
            ' left of the shaft, centered along it.
            Dim point As New PointF(CSng(Me.Width / 2), CSng(Me.Height / 2))

            ' Translate to the location where you want the text
            ' to be relative to the origin.
            e.Graphics.TranslateTransform(point.X, point.Y)

            ' Rotate counter-clockwise.
            e.Graphics.RotateTransform(m_Angle, System.Drawing.Drawing2D.MatrixOrder.Prepend)

            ' Offset the rotated text by half the string's width and height,
            ' so that it is centered about the point where you want it drawn.
            e.Graphics.TranslateTransform(-halfWidth, -halfHeight * 2, System.Drawing.Drawing2D.MatrixOrder.Prepend)

            ' Draw the text.
            Using MeasureBrush As New SolidBrush(m_FontColor)
                ' Drawn at the transformed origin; the transform is then reset so anything painted
                ' later on this Graphics does not inherit the rotation.
                e.Graphics.DrawString(m_Measure, m_Font, MeasureBrush, 0, 0)
            End Using

            ' Reset the graphics transform.
            e.Graphics.ResetTransform()
        End If
    End Sub
End Class
