''' <summary>
''' The plan views of Form1: each part's menu item, then the mouse at the pixel positions of the
''' views. Cube and Axe épaulé: screen = pos + value × 100 (front view x 100, y 300; left view x 400).
''' Fourche: screen = value × 0.455 + 120 in x, + 20 (underside) or + 329 (front) in y.
''' </summary>
Public Class PlanTests

    <Fact>
    Public Sub Demarrage_OuvreLaFenetreEtSaGrille()
        Dim f As Plan_3D.Form1 = Principale()
        Assert.Equal("Lecture de plan", f.Text)
        Assert.Equal({"Voir le 3D", "Cube", "Axe épaulé", "Fourche"}, f.MainMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        ' Form1_Load a chargé le cube, sans le choisir : seule la grille est dessinée
        Assert.Equal(0, f.numPiece)
        Assert.Equal(8, f.Nbpoint)
        Dim e As Bitmap = Ecran(f)
        Assert.Contains(Enumerable.Range(100, 10), Function(y) Not EstBlanc(e.GetPixel(40, y)))
        Assert.False(Trace(e, 150, 300))
    End Sub

    <Fact>
    Public Sub Cube_DessineLesDeuxVues()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        Assert.Equal(1, f.numPiece)
        Assert.Equal(12, f.NbFace)
        Assert.Equal(12, f.NbTrait)
        Assert.Equal(8, f.Nbpoint)
        Dim e As Bitmap = Ecran(f)
        Assert.True(Trace(e, 150, 300))
        Assert.True(Trace(e, 450, 300))
        ' Chaque mouvement redessine tout : 300 dessins ne gardent pas leurs tampons de 1,3 Mo
        Dim avant As Long = Process.GetCurrentProcess().WorkingSet64
        For k As Integer = 1 To 300
            Souris(f, "MouseMove", 300, 400)
        Next
        Assert.InRange(Process.GetCurrentProcess().WorkingSet64 - avant, Long.MinValue, 20 * 1048576)
    End Sub

    <Fact>
    Public Sub Cube_LesRemplissagesBlancsCachentLesAretesDeDerriere()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        ' 5 tiré en (60, 160) : l'arête 5-1 passe par (80, 230), l'arête 6-7 en y 200 est derrière la face
        Glisser(f, 100, 200, 60, 160)
        Dim e As Bitmap = Ecran(f)
        Assert.True(Trace(e, 80, 230))
        Assert.False(Trace(e, 150, 200))
    End Sub

    <Fact>
    Public Sub Cube_GlisserUnCoinDansChaqueVue()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        ' Vue de face : 7 et 8 sont en (200, 200), l'indice le plus bas l'emporte
        Glisser(f, 200, 200, 240, 180)
        Egaux({1.4, -1.2, 0}, f.Point(7).x, f.Point(7).y, f.Point(7).z)
        Egaux({1, -1, 1}, f.Point(8).x, f.Point(8).y, f.Point(8).z)
        ' Vue de gauche : 2 et 3 sont en (400, 300)
        Glisser(f, 400, 300, 380, 290)
        Egaux({0, -0.1, -0.2}, f.Point(2).x, f.Point(2).y, f.Point(2).z)
        Egaux({1, 0, 0}, f.Point(3).x, f.Point(3).y, f.Point(3).z)
    End Sub

    <Fact>
    Public Sub Cube_LesReglesDesDeuxVues()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        ' Vue de gauche : 5, 1, 4 puis 8 passent derrière leur voisin, qui garde un z au plus égal
        Glisser(f, 500, 200, 350, 200)
        Glisser(f, 500, 300, 350, 300)
        Glisser(f, 500, 300, 340, 300)
        Glisser(f, 500, 200, 330, 200)
        Egaux({-0.5, -0.5, -0.6, -0.7}, f.Point(6).z, f.Point(2).z, f.Point(3).z, f.Point(7).z)

        ' Vue de face : 5, 6, 7 puis 8 descendent sous leur voisin, qui garde un y au moins égal
        f.InitialiserPièce1ToolStripMenuItem.PerformClick()
        Glisser(f, 100, 200, 100, 350)
        Glisser(f, 100, 200, 100, 360)
        Glisser(f, 200, 200, 200, 370)
        Glisser(f, 200, 200, 200, 380)
        Egaux({0.5, 0.6, 0.7, 0.8}, f.Point(1).y, f.Point(2).y, f.Point(3).y, f.Point(4).y)
    End Sub

    <Fact>
    Public Sub Relacher_LacheLaSelection()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        ' Dans la boîte de 20 x 20 px autour de 7
        Glisser(f, 209, 191, 240, 180)
        Egaux({1.4, -1.2}, f.Point(7).x, f.Point(7).y)
        Dim avant() As Plan_3D.Form1.coord = CType(f.Point.Clone(), Plan_3D.Form1.coord())
        Souris(f, "MouseMove", 300, 400)
        Assert.Equal(avant.Skip(1), f.Point.Skip(1))
        ' Sur le bord de la boîte de 7, puis loin de tout coin : rien n'est pris
        Glisser(f, 250, 180, 300, 400)
        Glisser(f, 300, 100, 300, 400)
        Assert.Equal(avant.Skip(1), f.Point.Skip(1))
    End Sub

    <Fact>
    Public Sub AxeEpaule_DessineLesSectionsEtLesCercles()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce2ToolStripMenuItem)
        Assert.Equal(2, f.numPiece)
        Assert.Equal(8, f.NbTrait)
        Dim e As Bitmap = Ecran(f)
        ' Axe mixte à mi-hauteur (y 275), qui dépasse la section de 25 px à gauche
        Assert.Contains(Enumerable.Range(76, 20), Function(x) e.GetPixel(x, 275).R < 200)
        ' Vue de gauche : cercles de rayon 75 et 25 autour de (400, 275)
        Assert.True(Trace(e, 475, 275))
        Assert.True(Trace(e, 425, 275))
        Assert.False(Trace(e, 450, 290))
    End Sub

    <Fact>
    Public Sub AxeEpaule_GlisserUnCoinDeFace()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce2ToolStripMenuItem)
        Glisser(f, 100, 300, 90, 310)
        Egaux({-0.1, 0.1}, f.Point(1).x, f.Point(1).y)
        Egaux({-0.1, 0.1}, f.Point(2).x, f.Point(4).y)
    End Sub

    <Fact>
    Public Sub AxeEpaule_LesPointsLiesEtLesButees()
        Dim f As Plan_3D.Form1 = Principale()
        ' Pour chaque coin k : les points dont le x suit k, et celui dont le y suit k
        Dim xLies()() As Integer = {New Integer() {2}, New Integer() {1}, New Integer() {4, 5, 6}, New Integer() {3, 5, 6},
                                    New Integer() {3, 4, 6}, New Integer() {3, 4, 5}, New Integer() {8}, New Integer() {7}}
        Dim yLie() As Integer = {4, 5, 7, 1, 2, 8, 3, 6}
        For k As Integer = 1 To 8
            f.Pièce2ToolStripMenuItem.PerformClick()
            Dim x As Integer = 100 + f.Point(k).x * 100
            Dim y As Integer = 300 + f.Point(k).y * 100
            Glisser(f, x, y, x - 5, y + 5)
            Assert.Equal((x - 105) / 100, f.Point(k).x, 3)
            Assert.Equal((y - 295) / 100, f.Point(k).y, 3)
            Dim xk As Single = f.Point(k).x
            Assert.All(xLies(k - 1), Sub(j) Assert.Equal(xk, f.Point(j).x))
            Assert.Equal(f.Point(k).y, f.Point(yLie(k - 1)).y)
        Next

        ' Chaque section garde au moins 0.1 de large
        f.Pièce2ToolStripMenuItem.PerformClick()
        Glisser(f, 100, 300, 190, 300)
        Egaux({0.4, 0.4}, f.Point(1).x, f.Point(2).x)
        Glisser(f, 150, 350, 260, 350)
        Egaux({0.9, 0.9, 0.9, 0.9}, f.Point(3).x, f.Point(4).x, f.Point(5).x, f.Point(6).x)

        ' Un coin pris en vue de gauche ne bouge pas
        f.Pièce2ToolStripMenuItem.PerformClick()
        Dim avant() As Plan_3D.Form1.coord = CType(f.Point.Clone(), Plan_3D.Form1.coord())
        Glisser(f, 400, 300, 450, 330)
        Assert.Equal(avant.Skip(1), f.Point.Skip(1))
    End Sub

    <Fact>
    Public Sub Fourche_DessineLesTraitsDesPointes()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce3ToolStripMenuItem)
        Assert.Equal(3, f.numPiece)
        Dim e As Bitmap = Ecran(f)
        ' Pas de grille sous l'image
        Assert.DoesNotContain(Enumerable.Range(100, 10), Function(y) Not EstBlanc(e.GetPixel(40, y)))
        ' Vue de dessous : des pointes (120, 79) et (416, 79) vers (219, 137) et (318, 137)
        Assert.True(Trace(e, 169, 108))
        Assert.True(Trace(e, 367, 108))
        ' Vue de face : des pointes (120, 388) et (416, 388) vers (219, 444) et (318, 444)
        Assert.True(Trace(e, 169, 416))
        Assert.True(Trace(e, 367, 416))
    End Sub

    <Fact>
    Public Sub Fourche_GlisserLesPointes()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce3ToolStripMenuItem)
        ' Vue de dessous : x et z
        Glisser(f, 120, 79, 140, 100)
        Egaux({20 / 0.455, 131.868, 80 / 0.455}, f.Point(1).x, f.Point(1).y, f.Point(1).z)
        ' Vue de face : x seulement, y reste à 131.868
        Glisser(f, 416, 388, 430, 350)
        Egaux({310 / 0.455, 131.868, 130}, f.Point(2).x, f.Point(2).y, f.Point(2).z)
    End Sub

    <Fact>
    Public Sub Fourche_LesButees()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce3ToolStripMenuItem)
        Glisser(f, 120, 79, 300, 0)
        Egaux({118.68132, 10.989011}, f.Point(1).x, f.Point(1).z)
        Glisser(f, 174, 25, 174, 300)
        Egaux({118.68132, 254.94505}, f.Point(1).x, f.Point(1).z)
        Glisser(f, 416, 79, 200, 0)
        Egaux({534.0659, 10.989011}, f.Point(2).x, f.Point(2).z)
        Glisser(f, 363, 25, 363, 300)
        Egaux({534.0659, 254.94505}, f.Point(2).x, f.Point(2).z)
    End Sub

End Class
