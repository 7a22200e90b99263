''' <summary>
''' Lets the user reshape one of three parts by dragging its vertices with the mouse on flat
''' projected views drawn in the form. A menu handler loads the part's vertices and edges into the
''' shared Point, Trait and Face arrays, sets numPiece and calls Majgraph, which redraws every view
''' from those arrays through an off-screen buffer. MouseDown hit-tests the vertices and records
''' IndexSelect and the view that was hit in FaceSelect. MouseMove turns the cursor back into model
''' coordinates for that vertex, applies the part's constraints and redraws, and MouseUp clears the
''' selection.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Vertex of the current part: for parts 1 and 2 one unit is 100 pixels, for part 3 one unit is
    ''' 0.455 pixels; posFace and posGche reuse the structure as pixel origins with only x and y
    ''' set.
    ''' </summary>
    Public Structure coord
        Public x As Single 'coordonnée x, vue de dessus, plan X sur l'axe Y
        Public y As Single 'coordonnée y, vue de face et de gauche. Hauteur de la pièce
        Public z As Single 'coordonnée z, vue de gauche. Plan Z sur l'axe Y
    End Structure

    ''' <summary>
    ''' Triangle given by three indices into Point; ChargementPiece1 fills Face(1) to Face(12).
    ''' </summary>
    Public Structure lienface
        Public indexPt1 As Integer 'longe indexPt1
        Public indexPt2 As Integer 'longe indexPt2
        Public indexPt3 As Integer 'longe indexPt3
    End Structure

    ''' <summary>
    ''' Edge given by two indices into Point; Majgraph draws Trait(1) to Trait(NbTrait) as straight
    ''' lines for parts 1 and 2.
    ''' </summary>
    Public Structure lientrait
        Public indexPt1 As Integer 'longe indexPt1
        Public indexPt2 As Integer 'longe indexPt2
    End Structure

    ''' <summary>
    ''' Fixed arrays of 101 slots (0 to 100) shared by the loaders, the drawing and the mouse
    ''' handlers; every loader and loop starts at index 1, and MouseMove can write into Point(0)
    ''' when no vertex is selected, a slot no drawing reads.
    ''' </summary>
    Public Point(100) As coord
    Public Trait(100) As lientrait
    Public Face(100) As lienface
    ''' <summary>
    ''' Pixel origins of the two views: vertex (x, y, z) is drawn at posFace + 100*(x, y) and at
    ''' posGche + 100*(z, y), so screen y grows downward and points above the origin have negative
    ''' y.
    ''' </summary>
    Public posFace As coord
    Public posGche As coord

    ''' <summary>
    ''' Counts of edges, faces and vertices in use; loops run from 1 to these, so none may exceed
    ''' 100.
    ''' </summary>
    Public NbTrait As Integer
    Public NbFace As Integer
    Public Nbpoint As Integer
    ''' <summary>
    ''' Vertex being dragged, 0 when none; FaceSelect is True when it was grabbed in the front view
    ''' and False for the left view (parts 1 and 2) or the bottom view (part 3).
    ''' </summary>
    Private IndexSelect As Integer
    Private FaceSelect As Boolean
    ''' <summary>
    ''' Part shown: 1, 2 or 3; while it is 0, Majgraph draws only the grid.
    ''' </summary>
    Public numPiece As Integer


    ''' <summary>
    ''' Loads part 2 as eight vertices in the z = 0 plane joined by eight edges: points 1, 2, 4 and
    ''' 5 outline one rectangle and 3, 6, 7 and 8 a second one, which Majgraph also draws as two
    ''' concentric circles in the left view; Face and NbFace keep whatever an earlier load set.
    ''' </summary>
    Sub ChargementPiece2()
        ' Plateau épaulé. A partir de 0
        NbTrait = 8


        Trait(1).indexPt1 = 1
        Trait(1).indexPt2 = 2

        Trait(2).indexPt1 = 1
        Trait(2).indexPt2 = 4

        Trait(3).indexPt1 = 2
        Trait(3).indexPt2 = 5

        Trait(4).indexPt1 = 4
        Trait(4).indexPt2 = 5

        Trait(5).indexPt1 = 3
        Trait(5).indexPt2 = 6

        Trait(6).indexPt1 = 3
        Trait(6).indexPt2 = 7

        Trait(7).indexPt1 = 6
        Trait(7).indexPt2 = 8

        Trait(8).indexPt1 = 7
        Trait(8).indexPt2 = 8

        Nbpoint = 8

        Point(1).x = 0
        Point(1).y = 0
        Point(1).z = 0

        Point(2).x = 0
        Point(2).y = -0.5
        Point(2).z = 0

        Point(3).x = 0.5
        Point(3).y = 0.5
        Point(3).z = 0

        Point(4).x = 0.5
        Point(4).y = 0
        Point(4).z = 0

        Point(5).x = 0.5
        Point(5).y = -0.5
        Point(5).z = 0

        Point(6).x = 0.5
        Point(6).y = -1
        Point(6).z = 0

        Point(7).x = 1
        Point(7).y = 0.5
        Point(7).z = 0

        Point(8).x = 1
        Point(8).y = -1
        Point(8).z = 0

        ' With posFace at (100, 300), point 6 at (0.5, -1) is drawn at pixel (150, 200) and point
        ' 3 at (0.5, 0.5) at (150, 350), so the second rectangle is 150 pixels tall.
        posFace.x = 100
        posFace.y = 300

        posGche.x = 400
        posGche.y = 300
    End Sub

    ''' <summary>
    ''' Loads part 1 as a unit cube: points 1 to 4 form the square at y = 0 and points 5 to 8 the
    ''' square at y = -1, edges 1 to 8 outline both squares and edges 9 to 12 join each point to the
    ''' one four indices above it.
    ''' </summary>
    Sub ChargementPiece1()
        ' Cube. A partir de 0
        NbFace = 12

        Dim indexFace As Integer
        indexFace = 1
        Face(indexFace).indexPt1 = 1
        Face(indexFace).indexPt2 = 2
        Face(indexFace).indexPt3 = 6

        indexFace = 2
        Face(indexFace).indexPt1 = 6
        Face(indexFace).indexPt2 = 5
        Face(indexFace).indexPt3 = 1

        indexFace = 3
        Face(indexFace).indexPt1 = 3
        Face(indexFace).indexPt2 = 2
        Face(indexFace).indexPt3 = 6

        indexFace = 4
        Face(indexFace).indexPt1 = 6
        Face(indexFace).indexPt2 = 3
        Face(indexFace).indexPt3 = 7

        indexFace = 5
        Face(indexFace).indexPt1 = 3
        Face(indexFace).indexPt2 = 4
        Face(indexFace).indexPt3 = 7

        indexFace = 6
        Face(indexFace).indexPt1 = 7
        Face(indexFace).indexPt2 = 4
        Face(indexFace).indexPt3 = 8

        indexFace = 7
        Face(indexFace).indexPt1 = 4
        Face(indexFace).indexPt2 = 8
        Face(indexFace).indexPt3 = 5

        indexFace = 8
        Face(indexFace).indexPt1 = 1
        Face(indexFace).indexPt2 = 4
        Face(indexFace).indexPt3 = 5

        indexFace = 9
        Face(indexFace).indexPt1 = 1
        Face(indexFace).indexPt2 = 2
        Face(indexFace).indexPt3 = 3

        indexFace = 10
        Face(indexFace).indexPt1 = 4
        Face(indexFace).indexPt2 = 3
        Face(indexFace).indexPt3 = 1

        indexFace = 11
        Face(indexFace).indexPt1 = 5
        Face(indexFace).indexPt2 = 6
        Face(indexFace).indexPt3 = 7

        indexFace = 12
        Face(indexFace).indexPt1 = 8
        Face(indexFace).indexPt2 = 7
        Face(indexFace).indexPt3 = 5


        Dim indexTrait As Integer
        NbTrait = 12

        indexTrait = 1
        Trait(indexTrait).indexPt1 = 1
        Trait(indexTrait).indexPt2 = 2

        indexTrait = 2
        Trait(indexTrait).indexPt1 = 2
        Trait(indexTrait).indexPt2 = 3

        indexTrait = 3
        Trait(indexTrait).indexPt1 = 3
        Trait(indexTrait).indexPt2 = 4

        indexTrait = 4
        Trait(indexTrait).indexPt1 = 4
        Trait(indexTrait).indexPt2 = 1

        indexTrait = 5
        Trait(indexTrait).indexPt1 = 5
        Trait(indexTrait).indexPt2 = 6

        indexTrait = 6
        Trait(indexTrait).indexPt1 = 6
        Trait(indexTrait).indexPt2 = 7

        indexTrait = 7
        Trait(indexTrait).indexPt1 = 7
        Trait(indexTrait).indexPt2 = 8

        indexTrait = 8
        Trait(indexTrait).indexPt1 = 8
        Trait(indexTrait).indexPt2 = 5

        indexTrait = 9
        Trait(indexTrait).indexPt1 = 1
        Trait(indexTrait).indexPt2 = 5

        indexTrait = 10
        Trait(indexTrait).indexPt1 = 2
        Trait(indexTrait).indexPt2 = 6

        indexTrait = 11
        Trait(indexTrait).indexPt1 = 3
        Trait(indexTrait).indexPt2 = 7

        indexTrait = 12
        Trait(indexTrait).indexPt1 = 4
        Trait(indexTrait).indexPt2 = 8

        Nbpoint = 8

        ' In the front view, pairs that differ only in z coincide: points 1 and 2 both land at
        ' pixel (100, 300), and points 5 and 6 both land at (100, 200).
        Point(1).x = 0
        Point(1).y = 0
        Point(1).z = 1

        Point(2).x = 0
        Point(2).y = 0
        Point(2).z = 0

        Point(3).x = 1
        Point(3).y = 0
        Point(3).z = 0

        Point(4).x = 1
        Point(4).y = 0
        Point(4).z = 1

        Point(5).x = 0
        Point(5).y = -1
        Point(5).z = 1

        Point(6).x = 0
        Point(6).y = -1
        Point(6).z = 0

        Point(7).x = 1
        Point(7).y = -1
        Point(7).z = 0

        Point(8).x = 1
        Point(8).y = -1
        Point(8).z = 1

        posFace.x = 100
        posFace.y = 300

        posGche.x = 400
        posGche.y = 300
    End Sub

    ''' <summary>
    ''' Redraws the whole window for the current part into a BufferedGraphics allocated over
    ''' DisplayRectangle, then copies it to the form in one Render call, so the intermediate drawing
    ''' steps are never shown. The grid is drawn unless the part is 3, then at most one
    ''' part-specific block runs, chosen by numPiece. The Graphics, the buffer and the pen created
    ''' here are disposed at the end.
    ''' </summary>
    Sub Majgraph()

        Dim g As System.Drawing.Graphics ' Pour dessiner
        g = CreateGraphics()   'c'est initialisé avec ça

        ' Declared As Object, so the arithmetic and the choice of DrawLine overload are resolved
        ' at run time through late binding.
        Dim i, x1, y1, x2, y2 As Object
        Dim pt As Pen

        Dim buffer As BufferedGraphics
        Dim gc As BufferedGraphicsContext

        gc = BufferedGraphicsManager.Current
        buffer = gc.Allocate(g, DisplayRectangle)

        buffer.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        buffer.Graphics.Clear(Color.White)
        ' One pen serves first as the beige dashed grid pen and later, recoloured black with
        ' DashDot, for the axis lines of parts 2 and 3.
        pt = New Pen(Color.Beige, 1)
        If numPiece <> 3 Then
            ' Twenty vertical lines at x = 40, 80 and so on up to 800, each 520 pixels tall, then
            ' thirteen horizontal lines at y = 40 to 520, each 800 pixels wide: a 40-pixel grid,
            ' which is 0.4 model unit for parts 1 and 2.
            For i = 1 To 20
                x1 = i * 40
                y1 = 0
                x2 = x1
                y2 = 520
                pt.DashStyle = Drawing2D.DashStyle.Dash
                buffer.Graphics.DrawLine(pt, x1, y1, x2, y2)
            Next
            For i = 1 To 13
                y1 = i * 40
                x1 = 0
                y2 = y1
                x2 = 800
                pt.DashStyle = Drawing2D.DashStyle.Dash
                buffer.Graphics.DrawLine(pt, x1, y1, x2, y2)
            Next
        End If

        If numPiece = 3 Then
            ' As Point and New Point here mean the drawing structure, while Point(i) is the vertex
            ' array field.
            Dim p1, p2, p3 As Point
            Dim pts() As Point
            Dim pts_gche() As Point

            ' Part 3 is drawn over a bitmap placed at (100, 0); its two vertices are scaled by
            ' 0.455 and shifted by (120, 329) in the front view and by (120, 20) in the bottom
            ' view, the same mapping that MouseDown and MouseMove invert.
            Dim image As Bitmap = My.Resources.fourche
            buffer.Graphics.DrawImage(image, 100, 0)
            image.Dispose()


            ' With the loaded Point(1) = (0, 130, 130), x1 = CInt(120) = 120 and y1 = CInt(59.15 +
            ' 329) = 388; each end is then joined to fixed pixel points.
            x1 = CInt(Point(1).x * 0.455 + 120)
            y1 = CInt(Point(1).y * 0.455 + 329)

            x2 = CInt(Point(2).x * 0.455 + 120)
            y2 = CInt(Point(2).y * 0.455 + 329)

            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 175, 388)
            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 361, 388)

            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 219, 444)
            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 318, 444)

            Dim x As Object
            Dim y As Object

            pt.Color = Color.Black
            pt.DashStyle = Drawing2D.DashStyle.DashDot
            ' Axis line through each end, extended by a fifth of its length past both ends: for x1
            ' = 120, x = CInt(-19.8) = -20, so the line runs from x = 100 to x = 239.
            x = CInt((x1 - 219) * 0.2)
            y = CInt((y1 - 388) * 0.2)
            buffer.Graphics.DrawLine(pt, x1 + x, y1 + y, 219 - x, 388 - y)


            x = CInt((x2 - 318) * 0.2)
            y = CInt((y2 - 388) * 0.2)
            buffer.Graphics.DrawLine(pt, x2 + x, y2 + y, 318 - x, 388 - y)


            ' White triangles with fixed corners are painted over parts of the bitmap; the
            ' bottom-view block repeats them with the moving vertex as apex.
            p1 = New Point(127, 79)
            p2 = New Point(217, 25)
            p3 = New Point(217, 137)
            pts = New Point() {p1, p2, p3}
            buffer.Graphics.FillPolygon(Brushes.White, pts)

            p1 = New Point(406, 79)
            p2 = New Point(318, 27)
            p3 = New Point(318, 135)
            pts_gche = New Point() {p1, p2, p3}
            buffer.Graphics.FillPolygon(Brushes.White, pts_gche)

            ' The bottom view uses z instead of y: Point(1).z = 130 gives y1 = CInt(79.15) = 79,
            ' close to the height 81 used by the axis lines below.
            x1 = CInt(Point(1).x * 0.455 + 120)
            y1 = CInt(Point(1).z * 0.455 + 20)

            x2 = CInt(Point(2).x * 0.455 + 120)
            y2 = CInt(Point(2).z * 0.455 + 20)

            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 175, 50)
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 175, 109)

            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 362, 53)
            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 362, 109)

            ' The fill comes before the outlines from the vertex to x = 219 and x = 318, so the
            ' white triangle does not cover them.
            p1 = New Point(x1, y1)
            p2 = New Point(217, 25)
            p3 = New Point(217, 137)
            pts = New Point() {p1, p2, p3}
            buffer.Graphics.FillPolygon(Brushes.White, pts)

            p1 = New Point(x2, y2)
            p2 = New Point(318, 25)
            p3 = New Point(318, 137)
            pts_gche = New Point() {p1, p2, p3}
            buffer.Graphics.FillPolygon(Brushes.White, pts_gche)

            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 219, 137)
            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 318, 137)

            buffer.Graphics.DrawLine(Pens.Black, x1, y1, 219, 25)
            buffer.Graphics.DrawLine(Pens.Black, x2, y2, 318, 25)

            x = CInt((x1 - 219) * 0.2)
            y = CInt((y1 - 81) * 0.2)
            buffer.Graphics.DrawLine(pt, x1 + x, y1 + y, 219 - x, 81 - y)


            x = CInt((x2 - 318) * 0.2)
            y = CInt((y2 - 81) * 0.2)
            buffer.Graphics.DrawLine(pt, x2 + x, y2 + y, 318 - x, 81 - y)

            buffer.Graphics.DrawString("Vue de dessous", Me.Font, Brushes.Black, 233, 150)
            buffer.Graphics.DrawString("Vue de face", Me.Font, Brushes.Black, 237, 460)
        End If

        'On dessine la piece située sur le banc qui sera deplacée
        If numPiece = 1 Then
            ' Part 1 front view: with posFace at (100, 300), the loaded cube spans pixels 100 to
            ' 200 across and 200 to 300 down.
            For i = 1 To NbTrait
                x1 = (posFace.x + (Point(Trait(i).indexPt1).x * 100))
                y1 = (posFace.y + (Point(Trait(i).indexPt1).y * 100))
                x2 = (posFace.x + (Point(Trait(i).indexPt2).x * 100))
                y2 = (posFace.y + (Point(Trait(i).indexPt2).y * 100))
                buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)
            Next

            Dim p1, p2, p3, p4 As Point
            Dim pts0() As Point
            Dim pts1() As Point
            Dim pts2() As Point
            Dim pts3() As Point
            Dim pts4() As Point

            ' The five quadrilaterals are filled white one after another and cover every edge
            ' drawn beneath them, and only the outline 1-4-8-5 is stroked again afterwards, so
            ' edges inside that outline disappear; New Point takes integers, so the Single pixel
            ' values are rounded on conversion.
            p1 = New Point((Point(1).x * 100) + posFace.x, (Point(1).y * 100) + posFace.y)
            p2 = New Point((Point(4).x * 100) + posFace.x, (Point(4).y * 100) + posFace.y)
            p3 = New Point((Point(8).x * 100) + posFace.x, (Point(8).y * 100) + posFace.y)
            p4 = New Point((Point(5).x * 100) + posFace.x, (Point(5).y * 100) + posFace.y)
            pts0 = New Point() {p3, p4, p1, p2}
            buffer.Graphics.FillPolygon(Brushes.White, pts0)

            p1 = New Point((Point(1).x * 100) + posFace.x, (Point(1).y * 100) + posFace.y)
            p2 = New Point((Point(2).x * 100) + posFace.x, (Point(2).y * 100) + posFace.y)
            p3 = New Point((Point(5).x * 100) + posFace.x, (Point(5).y * 100) + posFace.y)
            p4 = New Point((Point(6).x * 100) + posFace.x, (Point(6).y * 100) + posFace.y)
            pts1 = New Point() {p3, p4, p2, p1}
            buffer.Graphics.FillPolygon(Brushes.White, pts1)


            p1 = New Point((Point(3).x * 100) + posFace.x, (Point(3).y * 100) + posFace.y)
            p2 = New Point((Point(4).x * 100) + posFace.x, (Point(4).y * 100) + posFace.y)
            p3 = New Point((Point(7).x * 100) + posFace.x, (Point(7).y * 100) + posFace.y)
            p4 = New Point((Point(8).x * 100) + posFace.x, (Point(8).y * 100) + posFace.y)
            pts2 = New Point() {p3, p4, p2, p1}
            buffer.Graphics.FillPolygon(Brushes.White, pts2)


            p1 = New Point((Point(1).x * 100) + posFace.x, (Point(1).y * 100) + posFace.y)
            p2 = New Point((Point(2).x * 100) + posFace.x, (Point(2).y * 100) + posFace.y)
            p3 = New Point((Point(3).x * 100) + posFace.x, (Point(3).y * 100) + posFace.y)
            p4 = New Point((Point(4).x * 100) + posFace.x, (Point(4).y * 100) + posFace.y)
            pts3 = New Point() {p3, p4, p1, p2}
            buffer.Graphics.FillPolygon(Brushes.White, pts3)


            p1 = New Point((Point(5).x * 100) + posFace.x, (Point(5).y * 100) + posFace.y)
            p2 = New Point((Point(6).x * 100) + posFace.x, (Point(6).y * 100) + posFace.y)
            p3 = New Point((Point(7).x * 100) + posFace.x, (Point(7).y * 100) + posFace.y)
            p4 = New Point((Point(8).x * 100) + posFace.x, (Point(8).y * 100) + posFace.y)
            pts4 = New Point() {p3, p4, p1, p2}
            buffer.Graphics.FillPolygon(Brushes.White, pts4)


            x1 = (posFace.x + (Point(1).x * 100))
            y1 = (posFace.y + (Point(1).y * 100))
            x2 = (posFace.x + (Point(4).x * 100))
            y2 = (posFace.y + (Point(4).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)

            x1 = (posFace.x + (Point(5).x * 100))
            y1 = (posFace.y + (Point(5).y * 100))
            x2 = (posFace.x + (Point(1).x * 100))
            y2 = (posFace.y + (Point(1).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)

            x1 = (posFace.x + (Point(8).x * 100))
            y1 = (posFace.y + (Point(8).y * 100))
            x2 = (posFace.x + (Point(5).x * 100))
            y2 = (posFace.y + (Point(5).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)

            x1 = (posFace.x + (Point(4).x * 100))
            y1 = (posFace.y + (Point(4).y * 100))
            x2 = (posFace.x + (Point(8).x * 100))
            y2 = (posFace.y + (Point(8).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)


            ' Left view: the same edges drawn with z as the horizontal axis from posGche, so point
            ' 1 at z = 1 lands at (500, 300) and point 2 at z = 0 lands at (400, 300).
            For i = 1 To NbTrait
                x1 = (posGche.x + (Point(Trait(i).indexPt1).z * 100))
                y1 = (posGche.y + (Point(Trait(i).indexPt1).y * 100))
                x2 = (posGche.x + (Point(Trait(i).indexPt2).z * 100))
                y2 = (posGche.y + (Point(Trait(i).indexPt2).y * 100))
                buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)
            Next

            ' Same masking as in the front view, after which only the outline 1-2-6-5 is stroked
            ' again.
            p1 = New Point((Point(1).z * 100) + posGche.x, (Point(1).y * 100) + posGche.y)
            p2 = New Point((Point(2).z * 100) + posGche.x, (Point(2).y * 100) + posGche.y)
            p3 = New Point((Point(6).z * 100) + posGche.x, (Point(6).y * 100) + posGche.y)
            p4 = New Point((Point(5).z * 100) + posGche.x, (Point(5).y * 100) + posGche.y)
            pts0 = New Point() {p1, p2, p3, p4}
            buffer.Graphics.FillPolygon(Brushes.White, pts0)

            p1 = New Point((Point(6).z * 100) + posGche.x, (Point(6).y * 100) + posGche.y)
            p2 = New Point((Point(7).z * 100) + posGche.x, (Point(7).y * 100) + posGche.y)
            p3 = New Point((Point(2).z * 100) + posGche.x, (Point(2).y * 100) + posGche.y)
            p4 = New Point((Point(3).z * 100) + posGche.x, (Point(3).y * 100) + posGche.y)
            pts1 = New Point() {p2, p4, p3, p1}
            buffer.Graphics.FillPolygon(Brushes.White, pts1)

            p1 = New Point((Point(5).z * 100) + posGche.x, (Point(5).y * 100) + posGche.y)
            p2 = New Point((Point(6).z * 100) + posGche.x, (Point(6).y * 100) + posGche.y)
            p3 = New Point((Point(7).z * 100) + posGche.x, (Point(7).y * 100) + posGche.y)
            p4 = New Point((Point(8).z * 100) + posGche.x, (Point(8).y * 100) + posGche.y)
            pts2 = New Point() {p1, p2, p3, p4}
            buffer.Graphics.FillPolygon(Brushes.White, pts2)

            p1 = New Point((Point(5).z * 100) + posGche.x, (Point(5).y * 100) + posGche.y)
            p2 = New Point((Point(8).z * 100) + posGche.x, (Point(8).y * 100) + posGche.y)
            p3 = New Point((Point(1).z * 100) + posGche.x, (Point(1).y * 100) + posGche.y)
            p4 = New Point((Point(4).z * 100) + posGche.x, (Point(4).y * 100) + posGche.y)
            pts3 = New Point() {p2, p1, p3, p4}
            buffer.Graphics.FillPolygon(Brushes.White, pts3)

            p1 = New Point((Point(1).z * 100) + posGche.x, (Point(1).y * 100) + posGche.y)
            p2 = New Point((Point(2).z * 100) + posGche.x, (Point(2).y * 100) + posGche.y)
            p3 = New Point((Point(3).z * 100) + posGche.x, (Point(3).y * 100) + posGche.y)
            p4 = New Point((Point(4).z * 100) + posGche.x, (Point(4).y * 100) + posGche.y)
            pts4 = New Point() {p1, p2, p3, p4}
            buffer.Graphics.FillPolygon(Brushes.White, pts4)

            x1 = (posGche.x + (Point(1).z * 100))
            y1 = (posGche.y + (Point(1).y * 100))
            x2 = (posGche.x + (Point(2).z * 100))
            y2 = (posGche.y + (Point(2).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)

            x1 = (posGche.x + (Point(5).z * 100))
            y1 = (posGche.y + (Point(5).y * 100))
            x2 = (posGche.x + (Point(6).z * 100))
            y2 = (posGche.y + (Point(6).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)

            x1 = (posGche.x + (Point(2).z * 100))
            y1 = (posGche.y + (Point(2).y * 100))
            x2 = (posGche.x + (Point(6).z * 100))
            y2 = (posGche.y + (Point(6).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)


            x1 = (posGche.x + (Point(1).z * 100))
            y1 = (posGche.y + (Point(1).y * 100))
            x2 = (posGche.x + (Point(5).z * 100))
            y2 = (posGche.y + (Point(5).y * 100))
            buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)


            buffer.Graphics.DrawString("Vue de face", Me.Font, Brushes.Black, posFace.x + 15, posFace.y + 20)
            buffer.Graphics.DrawString("Vue de gauche", Me.Font, Brushes.Black, posGche.x + 13, posGche.y + 20)

        End If

        If numPiece = 2 Then

            ' Part 2: both rectangles in the front view, then a dash-dot axis through the middle
            ' height of each, reaching 25 pixels past its left and right sides.
            For i = 1 To NbTrait
                x1 = (posFace.x + (Point(Trait(i).indexPt1).x * 100))
                y1 = (posFace.y + (Point(Trait(i).indexPt1).y * 100))
                x2 = (posFace.x + (Point(Trait(i).indexPt2).x * 100))
                y2 = (posFace.y + (Point(Trait(i).indexPt2).y * 100))
                buffer.Graphics.DrawLine(Pens.Black, x1, y1, x2, y2)
            Next

            ' Middle of edge 1-2: y = 0 and -0.5 give pixels 300 and 250, so y1 = 25 + 250 = 275,
            ' and the line runs from x = 75 to x = 175.
            x1 = (posFace.x + (Point(1).x * 100)) - 25
            y1 = ((posFace.y + (Point(1).y * 100)) - (posFace.y + (Point(2).y * 100))) / 2 + ((posFace.y + (Point(2).y * 100)))
            x2 = (posFace.x + (Point(4).x * 100)) + 25
            y2 = ((posFace.y + (Point(4).y * 100)) - (posFace.y + (Point(5).y * 100))) / 2 + ((posFace.y + (Point(5).y * 100)))

            pt.Color = Color.Black
            pt.DashStyle = Drawing2D.DashStyle.DashDot
            buffer.Graphics.DrawLine(pt, x1, y1, x2, y2)

            ' Points 3 and 6 at y = 0.5 and y = -1 give pixels 350 and 200, so this axis is also
            ' at y = 275 and runs from x = 125 to x = 225.
            x1 = (posFace.x + (Point(3).x * 100)) - 25
            y1 = ((posFace.y + (Point(3).y * 100)) - (posFace.y + (Point(6).y * 100))) / 2 + ((posFace.y + (Point(6).y * 100)))
            x2 = (posFace.x + (Point(7).x * 100)) + 25
            y2 = ((posFace.y + (Point(7).y * 100)) - (posFace.y + (Point(8).y * 100))) / 2 + ((posFace.y + (Point(8).y * 100)))

            pt.Color = Color.Black
            pt.DashStyle = Drawing2D.DashStyle.DashDot
            buffer.Graphics.DrawLine(pt, x1, y1, x2, y2)

            'Dessin du cercle vu de face
            Dim rayon As Object
            ' The left view of part 2 is two circles centred on x = posGche.x at each rectangle's
            ' middle height, each with a radius of half that rectangle's pixel height: 75 for
            ' rectangle 3-6 and 25 for rectangle 1-2; the larger is filled first so the smaller
            ' stays visible on top.
            y1 = ((posFace.y + (Point(3).y * 100)) - (posFace.y + (Point(6).y * 100))) / 2 + ((posFace.y + (Point(6).y * 100)))
            rayon = ((posFace.y + (Point(3).y * 100)) - (posFace.y + (Point(6).y * 100))) / 2
            buffer.Graphics.FillEllipse(Brushes.White, posGche.x - rayon, y1 - rayon, 2 * rayon, 2 * rayon)
            buffer.Graphics.DrawEllipse(Pens.Black, posGche.x - rayon, y1 - rayon, 2 * rayon, 2 * rayon)

            y1 = ((posFace.y + (Point(1).y * 100)) - (posFace.y + (Point(2).y * 100))) / 2 + ((posFace.y + (Point(2).y * 100)))
            rayon = ((posFace.y + (Point(1).y * 100)) - (posFace.y + (Point(2).y * 100))) / 2
            buffer.Graphics.FillEllipse(Brushes.White, posGche.x - rayon, y1 - rayon, 2 * rayon, 2 * rayon)
            buffer.Graphics.DrawEllipse(Pens.Black, posGche.x - rayon, y1 - rayon, 2 * rayon, 2 * rayon)

            'Milieu du cercle vu de face
            y1 = ((posFace.y + (Point(3).y * 100)) - (posFace.y + (Point(6).y * 100))) / 2 + ((posFace.y + (Point(6).y * 100)))
            rayon = ((posFace.y + (Point(3).y * 100)) - (posFace.y + (Point(6).y * 100))) / 2
            ' Cross lines through each centre, 10 pixels longer than the radius on each side,
            ' drawn with the dash-dot pen set above.
            buffer.Graphics.DrawLine(pt, posGche.x, y1 + rayon + 10, posGche.x, y1 - rayon - 10)

            buffer.Graphics.DrawLine(pt, posGche.x - rayon - 10, y1, posGche.x + rayon + 10, y1)


            y1 = ((posFace.y + (Point(1).y * 100)) - (posFace.y + (Point(2).y * 100))) / 2 + ((posFace.y + (Point(2).y * 100)))
            rayon = ((posFace.y + (Point(1).y * 100)) - (posFace.y + (Point(2).y * 100))) / 2
            buffer.Graphics.DrawLine(pt, posGche.x, y1 + rayon + 10, posGche.x, y1 - rayon - 10)

            buffer.Graphics.DrawLine(pt, posGche.x - rayon - 10, y1, posGche.x + rayon + 10, y1)



            buffer.Graphics.DrawString("Vue de face", Me.Font, Brushes.Black, posFace.x + 15, posFace.y + 70)
            buffer.Graphics.DrawString("Vue de gauche", Me.Font, Brushes.Black, posGche.x - 40, posGche.y + 70)

        End If

        ' The buffer must be rendered before it and the Graphics it targets are disposed.
        buffer.Render()
        buffer.Dispose()
        g.Dispose()
        pt.Dispose()

    End Sub

    ''' <summary>
    ''' Loads the cube at start-up, but numPiece stays 0, so only the grid is drawn until a menu
    ''' item chooses a part.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChargementPiece1()
        Majgraph()
    End Sub

    ''' <summary>
    ''' Picks the first vertex in index order whose projection lies strictly within 10 pixels of the
    ''' click on both axes, testing each vertex in the front view before the left view (for part 3,
    ''' the bottom view before the front view). Coinciding projections go to the lower index: a
    ''' click at (100, 300) on the loaded cube selects point 1, not point 2. IndexSelect stays 0
    ''' when nothing is hit.
    ''' </summary>
    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim i As Object
        IndexSelect = 0
        If numPiece <> 3 Then
            For i = 1 To Nbpoint
                If (e.X > posFace.x + (Point(i).x * 100) - 10) And (e.X < posFace.x + (Point(i).x * 100) + 10) Then
                    If (e.Y > posFace.y + (Point(i).y * 100) - 10) And (e.Y < posFace.y + (Point(i).y * 100) + 10) Then
                        IndexSelect = i
                        FaceSelect = True
                        Exit For
                    End If
                End If
                If (e.X > posGche.x + (Point(i).z * 100) - 10) And (e.X < posGche.x + (Point(i).z * 100) + 10) Then
                    If (e.Y > posGche.y + (Point(i).y * 100) - 10) And (e.Y < posGche.y + (Point(i).y * 100) + 10) Then
                        IndexSelect = i
                        FaceSelect = False
                        Exit For
                    End If
                End If
            Next
        Else
            ' Uses the same 0.455 scale and the same (120, 20) and (120, 329) offsets as Majgraph,
            ' so the hit boxes sit on the drawn vertices.
            For i = 1 To Nbpoint
                'Comme pour la piece 3 c'est un plateau percé, point vue de dessous
                If (e.X > Point(i).x * 0.455 + 120 - 10) And (e.X < Point(i).x * 0.455 + 120 + 10) Then
                    If (e.Y > Point(i).z * 0.455 + 20 - 10) And (e.Y < Point(i).z * 0.455 + 20 + 10) Then
                        IndexSelect = i
                        FaceSelect = False
                        Exit For
                    End If
                End If
                If (e.X > Point(i).x * 0.455 + 120 - 10) And (e.X < Point(i).x * 0.455 + 120 + 10) Then
                    If (e.Y > Point(i).y * 0.455 + 329 - 10) And (e.Y < Point(i).y * 0.455 + 329 + 10) Then
                        IndexSelect = i
                        FaceSelect = True
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs on every mouse move, with or without a pressed button, and always ends with a full
    ''' redraw; the selected vertex takes the cursor position in the view FaceSelect names, then the
    ''' part's constraints are applied.
    ''' </summary>
    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles Me.MouseMove

        ' Part 3 inverts the drawing mapping: a cursor at (175, 389) in the front view gives x =
        ' 55 / 0.455 ≈ 120.88 and y = 60 / 0.455 ≈ 131.87.
        If numPiece = 3 Then

            If FaceSelect = True Then
                Point(IndexSelect).x = (e.X - 120) / 0.455
                Point(IndexSelect).y = (e.Y - 329) / 0.455
            Else
                Point(IndexSelect).x = (e.X - 120) / 0.455
                Point(IndexSelect).z = (e.Y - 20) / 0.455
            End If


            'On bloque le mouvement
            If Point(1).x > 120.87912087912088 Then Point(1).x = 118.68132
            ' With the 0.455 scale, point 1 past screen x 175 is pulled back to about 174 and
            ' point 2 left of x 362 is pushed to about 363; both y values are forced to about
            ' 131.87 (screen 389), and both z values are held between 10.99 and 254.95, screen 25
            ' to 136 in the bottom view.
            If Point(2).x < 531.8681318681319 Then Point(2).x = 534.0659

            If Point(1).y <> 131.86813186813185 Then Point(1).y = 131.86813
            If Point(2).y <> 131.86813186813185 Then Point(2).y = 131.86813

            If Point(1).z < 10.989010989010989 Then Point(1).z = 10.989011
            If Point(2).z < 10.989010989010989 Then Point(2).z = 10.989011

            If Point(1).z > 254.94505494505495 Then Point(1).z = 254.94505
            If Point(2).z > 254.94505494505495 Then Point(2).z = 254.94505

        End If
        ' Part 1 then keeps the z of points 6, 2, 3 and 7 no greater than that of 5, 1, 4 and 8,
        ' and the y of points 1, 2, 3 and 4 no less than that of 5, 6, 7 and 8; dragging the first
        ' of a pair past its partner pulls it back, while dragging the partner past it carries the
        ' first along, e.g. point 6 dragged to z = 1.2 against point 5 at z = 1 returns to 1.
        If numPiece = 1 Then

            ' A front-view drag sets x and y and a left-view drag sets z and y; the third
            ' coordinate of the dragged vertex is kept.
            If FaceSelect = True Then
                Point(IndexSelect).x = (e.X - posFace.x) / 100
                Point(IndexSelect).y = (e.Y - posFace.y) / 100
            Else
                Point(IndexSelect).z = (e.X - posGche.x) / 100
                Point(IndexSelect).y = (e.Y - posGche.y) / 100

            End If

            'Vue de gauche 
            '6,5
            If Point(6).z >= Point(5).z Then Point(6).z = Point(5).z
            '2,1
            If Point(2).z >= Point(1).z Then Point(2).z = Point(1).z
            '3,4
            If Point(3).z >= Point(4).z Then Point(3).z = Point(4).z
            '7,8
            If Point(7).z >= Point(8).z Then Point(7).z = Point(8).z

            'Vue de face
            '1,5
            If Point(1).y <= Point(5).y Then Point(1).y = Point(5).y
            '2,6
            If Point(2).y <= Point(6).y Then Point(2).y = Point(6).y
            '3,7
            If Point(3).y <= Point(7).y Then Point(3).y = Point(7).y
            '4,8
            If Point(4).y <= Point(8).y Then Point(4).y = Point(8).y

        End If

        ' Part 2 follows only front-view drags; a vertex grabbed in the left view does not move,
        ' though the alignment and clamps below still run.
        If numPiece = 2 Then

            If FaceSelect = True Then
                Point(IndexSelect).x = (e.X - posFace.x) / 100
                Point(IndexSelect).y = (e.Y - posFace.y) / 100
            Else

            End If

            'Vue de face
            'Premier plateau
            Select Case IndexSelect
                ' Vertices sharing an edge with the dragged one are realigned so both rectangles
                ' keep straight sides: dragging point 1 carries point 2's x and point 4's y, and
                ' points 3 to 6 always share one x, so dragging any of them moves that whole side.
                Case 1
                    Point(2).x = Point(1).x
                    Point(4).y = Point(1).y

                Case 2
                    Point(1).x = Point(2).x
                    Point(5).y = Point(2).y

                Case 3
                    Point(4).x = Point(3).x
                    Point(5).x = Point(3).x
                    Point(6).x = Point(3).x
                    Point(7).y = Point(3).y
                Case 4
                    Point(3).x = Point(4).x
                    Point(5).x = Point(4).x
                    Point(6).x = Point(4).x
                    Point(1).y = Point(4).y

                Case 5
                    Point(4).x = Point(5).x
                    Point(3).x = Point(5).x
                    Point(6).x = Point(5).x
                    Point(2).y = Point(5).y

                Case 6
                    Point(4).x = Point(6).x
                    Point(5).x = Point(6).x
                    Point(3).x = Point(6).x
                    Point(8).y = Point(6).y

                Case 7
                    Point(8).x = Point(7).x
                    Point(3).y = Point(7).y

                Case 8
                    Point(7).x = Point(8).x
                    Point(6).y = Point(8).y

            End Select

            'On bloque le déplacement de certains trait, pour ne pas que les coordonnéses soient egale où inferieur
            If Point(1).x > (Point(3).x - 0.1) Then Point(1).x = Point(3).x - 0.1
            ' Points 1 and 2 stay at least 0.1 unit (10 pixels) left of point 3, and points 3 to 6
            ' at least 0.1 left of point 7: with point 3 at x = 0.5, dragging point 1 to 0.45
            ' aligns point 2 with it, then both are clamped to 0.4, pixel 140.
            If Point(2).x > (Point(3).x - 0.1) Then Point(2).x = Point(3).x - 0.1

            If Point(3).x > (Point(7).x - 0.1) Then Point(3).x = Point(7).x - 0.1
            If Point(4).x > (Point(7).x - 0.1) Then Point(4).x = Point(7).x - 0.1
            If Point(5).x > (Point(7).x - 0.1) Then Point(5).x = Point(7).x - 0.1
            If Point(6).x > (Point(7).x - 0.1) Then Point(6).x = Point(7).x - 0.1


        End If

        ' The redraw runs even when no vertex is selected.
        Majgraph()

    End Sub

    ''' <summary>
    ''' Only IndexSelect is cleared; FaceSelect keeps its last value, so later moves with no button
    ''' pressed can write the cursor position into Point(0).
    ''' </summary>
    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        IndexSelect = 0
    End Sub

    ''' <summary>
    ''' Majgraph draws through its own CreateGraphics, not through e.Graphics.
    ''' </summary>
    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Majgraph()
    End Sub

    Private Sub DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DToolStripMenuItem.Click
        viewerdirect3d.visionneuse.Main()
    End Sub

    ''' <summary>
    ''' Reloading puts every cube vertex back at its starting position, discarding earlier drags.
    ''' </summary>
    Private Sub InitialiserPièce1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitialiserPièce1ToolStripMenuItem.Click
        ChargementPiece1()
        numPiece = 1
        Majgraph()
    End Sub

    ''' <summary>
    ''' Replaces the points and edges with those of part 2 and discards earlier drags; Face and
    ''' NbFace keep the cube's values.
    ''' </summary>
    Private Sub Pièce2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pièce2ToolStripMenuItem.Click
        ChargementPiece2()
        numPiece = 2
        Majgraph()
    End Sub
    ''' <summary>
    ''' Here numPiece is set before the load; the loaders do not read it, so either order gives the
    ''' same result.
    ''' </summary>
    Private Sub Pièce3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pièce3ToolStripMenuItem.Click
        numPiece = 3
        ChargementPiece3()
        Majgraph()
    End Sub

    ''' <summary>
    ''' Loads part 3 as just two vertices in units of the 0.455 pixel scale: Point(1) lands at
    ''' screen x 120 and Point(2) at 650 * 0.455 + 120 ≈ 416, both with y and z at 130, which is
    ''' screen 388 in the front view and 79 in the bottom view. Trait, Face and points 3 and above
    ''' keep whatever an earlier load left; part 3's drawing and hit test read only points 1 and 2.
    ''' </summary>
    Sub ChargementPiece3()
        ' Plateau percé. La pièce se déplacera en vue de dessous. A partir de 0

        Nbpoint = 2

        Point(1).x = 0
        Point(1).y = 130
        Point(1).z = 130

        'On peut déplacer que l'abscisse
        Point(2).x = 650
        ' Any mouse move snaps both y values to about 131.87, since MouseMove forces that value
        ' whenever y differs from it.
        Point(2).y = 130
        Point(2).z = 130

    End Sub

End Class
