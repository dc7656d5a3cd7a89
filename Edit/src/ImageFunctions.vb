Option Explicit On

#Region " Importazioni "

Imports System.Drawing
Imports System.Drawing.Drawing2D

#End Region

Friend Module ImageFunctions
    ''' <summary>
    ''' Dalle coordinate dei vertici indica il baricentro con approssimazione all'intero più vicino
    ''' </summary>
    ''' <param name="Corners">Passare l'array con i vertici della forma.</param>
    ''' <returns>Il punto baricentrico</returns>
    Function GetBaricenter(ByRef Corners() As Drawing.Point) As Drawing.Point
        ' Math.Round rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
        Dim A As Drawing.PointF = GetBaricenterF(Corners)
        GetBaricenter.X = CInt(Math.Round(A.X))
        GetBaricenter.Y = CInt(Math.Round(A.Y))
    End Function

    ''' <summary>
    ''' Dalle coordinate dei vertici indica il baricentro
    ''' </summary>
    ''' <param name="Corners">Passare l'array con i vertici della forma.</param>
    ''' <returns>Il punto baricentrico</returns>
    Function GetBaricenterF(ByRef Corners() As Drawing.Point) As Drawing.PointF
        Dim SX As Integer = 0, SY As Integer = 0, I As Integer = 0, ID1 As Integer, ID2 As Integer
        ' Calcolo dei valori 
        For Each Punto As Point In Corners
            SX += Punto.X
            SY += Punto.Y
            I += 1
        Next
        ' calcolo degli indici 
        ID1 = 0
        ID2 = Corners.Length - 1
        ' A closed outline repeats its first vertex at the end, and that copy is dropped so it
        ' is not counted twice. For example {(0,0),(4,0),(4,2),(0,0)} gives (8,2)/3 = (2.67,
        ' 0.67). An empty array throws here; a single point counts as closed and gives 0/0,
        ' which is NaN.
        If Corners(ID1).Equals(Corners(ID2)) = True Then
            SX -= Corners(ID1).X
            SY -= Corners(ID1).Y
            I -= 1
        End If
        Return New PointF With {
            .X = SX / I,
            .Y = SY / I
            }
    End Function
    ''' <summary>
    ''' Dalle coordinate dei vertici indica il baricentro
    ''' </summary>
    ''' <param name="CornersF">Passare l'array con i vertici della forma.</param>
    ''' <returns>Il punto baricentrico</returns>
    Function GetBaricenterF(ByRef CornersF() As Drawing.PointF) As Drawing.PointF
        Dim SX As Single = 0, SY As Single = 0, Conta As Integer = 0, I As Integer, J As Integer
        ' Calcolo dei valori 
        For Each Punto As Drawing.PointF In CornersF
            SX += Punto.X
            SY += Punto.Y
            Conta += 1
        Next
        ' calcolo degli indici 
        I = 0
        J = CornersF.Length - 1
        ' Same closing-vertex rule as the Point overload.
        If CornersF(I).Equals(CornersF(J)) = True Then
            SX -= CornersF(I).X
            SY -= CornersF(I).Y
            Conta -= 1
        End If

        Return New PointF With {.X = SX / Conta, .Y = SY / Conta}
    End Function

    ''' <summary>
    ''' Porta i vertici della forma relativi al baricentro
    ''' </summary>
    ''' <param name="Corners">Passare l'array con i vertici della forma.</param>
    Sub MakeAllRelativeToCenter(ByRef Corners() As Drawing.Point)
        Dim BariCenter As Point
        ' The rounded centroid is used, so the shifted vertices stay whole numbers but may be
        ' off centre by up to half a pixel.
        BariCenter = GetBaricenter(Corners)
        MakeAllRelativeToCenter(Corners, BariCenter)
    End Sub

    ''' <summary>
    ''' Changes the caller's array in place.
    ''' </summary>
    Sub MakeAllRelativeToCenter(ByRef Corners() As Drawing.Point, ByVal Center As Drawing.Point)
        Dim centerX As Single
        Dim centerY As Single
        Dim I As Long
        centerX = Center.X
        centerY = Center.Y

        For I = 0 To Corners.Length - 1
            Corners(I).X -= centerX
            Corners(I).Y -= centerY
        Next
    End Sub

    ''' <summary>
    ''' Ritorna un rettangolo ruotato a partire dal centro
    ''' </summary>
    Sub RectangleRotate(ByRef Corners() As Drawing.Point, ByVal Angle As Integer)
        ' Needs at least four points and rotates only the first four. The array is changed in
        ' place: it is centred on its rounded centroid and rotated. Each coordinate is rounded
        ' back to Integer, then shifted so the smallest X and Y are 0.
        Dim CorX As Single, CorY As Single, Seno As Single, Coseno As Single, Rad As Single
        ' Porta i punti rispetto al centro
        MakeAllRelativeToCenter(Corners)
        ' Calcola seno e coseno dell'angolo prescelto 
        ' dato che valore precalcolato è assunto nella viola 
        ' formula di rotazione 
        Rad = Angle * Math.PI / 180
        Seno = Math.Sin(Rad)
        Coseno = Math.Cos(Rad)
        ' Ciclo per ottenere le rotazioni
        Dim InX As Single, InY As Single
        For I As Integer = 0 To 3
            InX = Corners(I).X
            InY = Corners(I).Y
            ' With Y pointing down, a positive Angle turns counter-clockwise on screen. At 90
            ' degrees, (0,0),(4,0),(0,2),(4,2) are centred to (-2,-1),(2,-1),(-2,1),(2,1).
            ' They rotate to (-1,2),(-1,-2),(1,2),(1,-2) and shift to (0,4),(0,0),(2,4),(2,0).
            Corners(I).X = InX * Coseno + InY * Seno
            Corners(I).Y = -InX * Seno + InY * Coseno
        Next

        ' Calcola gli spostamenti negativi minori se presenti
        CorX = Corners(0).X
        CorY = Corners(0).Y

        For I As Integer = 1 To 3
            ' Keeps the minimum of each axis, which the last loop subtracts.
            If CorX > Corners(I).X Then
                CorX = Corners(I).X
            End If
            If CorY > Corners(I).Y Then
                CorY = Corners(I).Y
            End If
        Next

        ' Riallinea tutti i punti rispetto alla Corners
        For I As Integer = 0 To 3
            Corners(I).X -= CorX
            Corners(I).Y -= CorY
        Next
    End Sub

    ''' <summary>
    ''' Same rotation as RectangleRotate, but the result is a new PointF array with no rounding.
    ''' Corners is still changed and is left centred on its rounded centroid.
    ''' </summary>
    Function RectangleRotateF(ByRef Corners() As Drawing.Point, ByVal Angle As Integer) As Drawing.PointF()
        Dim CorX As Single, CorY As Single, Seno As Single, Coseno As Single, Rad As Single, Newcorner() As Drawing.PointF
        ' Porta i punti rispetto al centro
        MakeAllRelativeToCenter(Corners)
        ' Calcola seno e coseno dell'angolo prescelto 
        ' dato che valore precalcolato è assunto nella viola 
        ' formula di rotazione 
        Rad = Angle * Math.PI / 180
        Seno = Math.Sin(Rad)
        Coseno = Math.Cos(Rad)
        ' Ciclo per ottenere le rotazioni
        Dim InX As Single, InY As Single
        ReDim Newcorner(3)
        For I As Integer = 0 To 3
            InX = Corners(I).X
            InY = Corners(I).Y
            Newcorner(I).X = InX * Coseno + InY * Seno
            Newcorner(I).Y = -InX * Seno + InY * Coseno
        Next

        ' Calcola gli spostamenti negativi minori se presenti
        CorX = Newcorner(0).X
        CorY = Newcorner(0).Y

        For I As Integer = 1 To 3
            If CorX > Newcorner(I).X Then
                CorX = Newcorner(I).X
            End If
            If CorY > Newcorner(I).Y Then
                CorY = Newcorner(I).Y
            End If
        Next

        ' Riallinea tutti i punti rispetto alla Corners
        For I As Integer = 0 To 3
            Newcorner(I).X -= CorX
            Newcorner(I).Y -= CorY
        Next
        Return Newcorner
    End Function

    ''' <summary>
    ''' Restituisce le dimensioni minime aree per contenere il poligono
    ''' </summary>
    ''' <param name="Corners">Passare l'array con le coordinate del poligono</param>
    Function SizeAllPositivePolygon(ByVal Corners() As Drawing.Point) As Drawing.Point
        ' Starts at 0, so negative coordinates are ignored. The result is width and height
        ' only for shapes already shifted to non-negative values, as RectangleRotate leaves
        ' them. An empty array gives (0,0).
        SizeAllPositivePolygon.X = 0
        SizeAllPositivePolygon.Y = 0
        For Each Corner As Drawing.Point In Corners
            If SizeAllPositivePolygon.X < Corner.X Then SizeAllPositivePolygon.X = Corner.X
            If SizeAllPositivePolygon.Y < Corner.Y Then SizeAllPositivePolygon.Y = Corner.Y
        Next
    End Function
    ''' <summary>
    ''' Index 0 is the minimum X and Y; index 1 becomes the width and height, not the opposite
    ''' corner. Corners must hold at least one point.
    ''' </summary>
    Function GetBoundingBox(ByVal Corners() As Drawing.Point) As Drawing.Point()
        Dim Output(1) As Point
        Output(0) = New Point
        Output(1) = New Point

        Output(0).X = Corners(0).X
        Output(1).X = Corners(0).X

        Output(0).Y = Corners(0).Y
        Output(1).Y = Corners(0).Y

        For Each Element As Point In Corners
            'Calcolo della larghezza
            If Element.X > Output(1).X Then Output(1).X = Element.X
            If Element.Y > Output(1).Y Then Output(1).Y = Element.Y
            If Element.X < Output(0).X Then Output(0).X = Element.X
            If Element.Y < Output(0).Y Then Output(0).Y = Element.Y
        Next
        Output(1).X -= Output(0).X
        Output(1).Y -= Output(0).Y
        Return Output
    End Function


    Function ImageRender(ByRef Source As Image, ByVal Corners() As Drawing.Point) As Image
        ' Drawing uses this copy; Source itself is not changed.
        Dim bit As New Bitmap(Source)
        Dim bit_n As Bitmap
        Dim gr_n As Graphics

        Dim Larghezza As Point = SizeAllPositivePolygon(Corners)
        ' A zero width or height makes the Bitmap constructor throw.
        bit_n = New Bitmap(Larghezza.X, Larghezza.Y)
        gr_n = Graphics.FromImage(bit_n)
        ' DrawImage maps the image's upper-left, upper-right and lower-left corners to three
        ' points and derives the fourth. Corners is ByVal, so the caller's array keeps all its
        ' points.
        ReDim Preserve Corners(2)

        gr_n.DrawImage(bit, Corners)
        gr_n.Dispose()
        bit.Dispose()
        ImageRender = bit_n

    End Function
    Function ImageRotate(ByRef Source As Image, ByVal Angle As Integer) As Image
        Dim bit As New Bitmap(Source)
        Dim Punti() As Drawing.Point
        Dim LarghezzaSource As Single, AltezzaSource As Single

        LarghezzaSource = bit.Width
        AltezzaSource = bit.Height
        bit.Dispose()
        ' Order must be upper-left, upper-right, lower-left, lower-right, since ImageRender
        ' hands the first three to DrawImage.
        Punti = {New Drawing.Point(0, 0),
           New Drawing.Point(LarghezzaSource, 0),
           New Drawing.Point(0, AltezzaSource),
           New Drawing.Point(LarghezzaSource, AltezzaSource)}
        ' The canvas becomes the bounding box of the rotated corners, so a 4 x 2 image turned
        ' 90 degrees gives a 2 x 4 result.
        RectangleRotate(Punti, Angle)
        ImageRotate = ImageRender(Source, Punti)
    End Function

    ''' <summary>
    ''' Every vertex keeps its own direction but is placed at the first vertex's distance from
    ''' the centroid plus Increment. The result lies on one circle, so the shape is kept only
    ''' when the vertices were already equidistant. For the square (0,0),(2,0),(2,2),(0,2) with
    ''' Increment 1, the radius is 1.414 + 1 = 2.414 and (2,0) becomes (3,-1).
    ''' </summary>
    Function EnlargeInscriviblePolygon(ByVal Shape() As Point, ByVal Increment As Single) As Point()
        Dim currentTan As Double, output As New List(Of Point)
        Dim CenterF As PointF, pointD As New PointF
        CenterF = GetBaricenterF(Shape)
        pointD.X = Shape(0).X - CenterF.X
        pointD.Y = Shape(0).Y - CenterF.Y
        Dim length As Double = Math.Sqrt((pointD.X ^ 2) + (pointD.Y ^ 2))
        length += Increment
        For Each P As Point In Shape
            pointD.X = P.X - CenterF.X
            pointD.Y = P.Y - CenterF.Y
            ' Atan2(0,0) is 0, so a vertex on the centroid is pushed along +X.
            currentTan = Math.Atan2(pointD.Y, pointD.X)
            pointD.Y = Math.Sin(currentTan) * length
            pointD.X = Math.Cos(currentTan) * length

            pointD.X = Math.Round(pointD.X)
            pointD.Y = Math.Round(pointD.Y)
            output.Add(New Point(Math.Round(CenterF.X + pointD.X), Math.Round(CenterF.Y + pointD.Y)))
        Next
        Return output.ToArray
    End Function

    ''' <summary>
    ''' Each vertex moves Increment further from the centroid along its own ray, so edges are
    ''' not offset by a constant distance. A negative Increment shrinks the shape; one larger
    ''' than a vertex's distance sends it past the centroid to the opposite side.
    ''' </summary>
    Function EnlargePolygon(ByVal Shape() As Point, ByVal Increment As Single) As Point()
        Dim currentTan As Double, output As New List(Of Point)
        Dim CenterF As PointF, pointD As New PointF
        CenterF = GetBaricenterF(Shape)
        ' A repeated closing vertex is left out of the centroid but still moved, so the output
        ' has as many points as Shape.
        For Each P As Point In Shape
            pointD.X = P.X - CenterF.X
            pointD.Y = P.Y - CenterF.Y
            Dim length As Double = Math.Sqrt((pointD.X ^ 2) + (pointD.Y ^ 2))
            currentTan = Math.Atan2(pointD.Y, pointD.X)
            length += Increment
            pointD.Y = Math.Sin(currentTan) * length
            pointD.X = Math.Cos(currentTan) * length
            ' The offset is rounded before it is added, and the sum is rounded again because
            ' CenterF can be fractional.
            pointD.X = Math.Round(pointD.X)
            pointD.Y = Math.Round(pointD.Y)
            output.Add(New Point(Math.Round(CenterF.X + pointD.X), Math.Round(CenterF.Y + pointD.Y)))
        Next
        Return output.ToArray
    End Function
    ''' <summary>
    ''' Same as EnlargePolygon without any rounding.
    ''' </summary>
    Function EnlargePolygonF(ByVal Shape() As PointF, ByVal Increment As Single) As PointF()
        Dim currentTan As Double, output As New List(Of PointF)
        Dim CenterF As PointF, pointD As New PointF
        CenterF = GetBaricenterF(Shape)
        For Each P As PointF In Shape
            pointD.X = P.X - CenterF.X
            pointD.Y = P.Y - CenterF.Y
            Dim length As Double = Math.Sqrt((pointD.X ^ 2) + (pointD.Y ^ 2))
            currentTan = Math.Atan2(pointD.Y, pointD.X)
            length += Increment
            pointD.Y = Math.Sin(currentTan) * length
            pointD.X = Math.Cos(currentTan) * length
            output.Add(New PointF(CenterF.X + pointD.X, CenterF.Y + pointD.Y))
        Next
        Return output.ToArray
    End Function

    ''' <summary>
    ''' Draws Source onto the parallelogram of Corners (upper-left, upper-right, lower-left), as
    ''' the three-point DrawImage does, but through the world transform: Mono's GDI+ leaves the
    ''' transform out of the three-point form, so a turned page would lose it.
    ''' </summary>
    Sub DrawImageOnParallelogram(ByVal Target As Graphics, ByVal Source As Image, ByVal Corners() As Drawing.Point)
        Dim Saved As Matrix = Target.Transform
        Dim Frame As New Rectangle(0, 0, Source.Width, Source.Height)
        ' Composed here and set whole: Mono's GDI+ loses the clip when a page unit is in force
        ' and MultiplyTransform is used.
        Using Placing As New Matrix(Frame, New Drawing.Point() {Corners(0), Corners(1), Corners(2)})
            Placing.Multiply(Saved, MatrixOrder.Append)
            Target.Transform = Placing
        End Using
        Target.DrawImage(Source, Frame)
        Target.Transform = Saved
    End Sub

End Module
