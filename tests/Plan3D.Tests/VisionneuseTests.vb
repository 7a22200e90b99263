''' <summary>
''' The 3D viewer on the state that the main form left, through visionneuse's own code on the
''' DirectX stand-in.
''' </summary>
Public Class VisionneuseTests

    ''' <summary>
    ''' Moves the shared corner at (200, 200), then checks that each of the form's 12 faces becomes
    ''' three consecutive vertices, in face order, with y and z negated.
    ''' </summary>
    <Fact>
    Public Sub Cube_LesDouzeFacesSurLesPointsGlisses()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        Glisser(f, 200, 200, 240, 180)
        Using v As visionneuse = NouvelleVisionneuse()
            Assert.Equal(12, Champ(v, "nbretri"))
            Dim d() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored = Sommets(v)
            For t As Integer = 0 To 11
                Dim face As Plan_3D.Form1.lienface = f.Face(t + 1)
                Dim indices() As Integer = {face.indexPt1, face.indexPt2, face.indexPt3}
                For k As Integer = 0 To 2
                    Dim p As Plan_3D.Form1.coord = f.Point(indices(k))
                    ' Vertex t × 3 + k is corner k of face t + 1, so any face left out or read in
                    ' a different order shifts every later check.
                    Egaux({p.x, -p.y, -p.z}, d(t * 3 + k).X, d(t * 3 + k).Y, d(t * 3 + k).Z)
                Next
            Next
            ' d(11) is t = 3, k = 2: the last corner of face 4, which is the dragged corner 7, so
            ' (1.4, -1.2, 0) comes out as (1.4, 1.2, 0).
            Egaux({1.4, 1.2, 0}, d(11).X, d(11).Y, d(11).Z)
        End Using
        ' Un nombre impair de faces : la dernière passe ne lit pas la face d'après
        f.NbFace = 11
        ' A new viewer reads the face count from the form again, so after NbFace drops to 11,
        ' nbretri must follow it.
        Using v As visionneuse = NouvelleVisionneuse()
            Assert.Equal(11, Champ(v, "nbretri"))
        End Using
    End Sub

    <Fact>
    Public Sub AxeEpaule_DeuxCylindresDuRayonEtDuCentreGlisses()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce2ToolStripMenuItem)
        ' 1 en (-0.1, 0.1) : rayon (0.1 + 0.5) / 2 = 0.3, centre 0.3 - 0.5 = -0.2
        Glisser(f, 100, 300, 90, 310)
        Using v As visionneuse = NouvelleVisionneuse()
            ' 488 triangles are two cylinders of 244 each; the second one starts at vertex 244 ×
            ' 3.
            Assert.Equal(488, Champ(v, "nbretri"))
            Dim d() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored = Sommets(v)
            ' With y negated, the axis sits at y 0.2 in the viewer, so the first vertex lies 0.3
            ' below it, at 0.2 − 0.3 = −0.1 with z 0, and the third vertex reaches the section's
            ' other end at x 0.5.
            Egaux({-0.1, -0.1, 0, 0.5}, d(0).X, d(0).Y, d(0).Z, d(2).X)
            ' Every vertex of the first 122 triangles lies at 0.3 from the line y 0.2, z 0, which
            ' is the radius taken from the dragged corner.
            For s As Integer = 0 To 122 * 3 - 1
                Assert.Equal(0.3, Math.Sqrt((d(s).Y - 0.2) ^ 2 + d(s).Z ^ 2), 4)
            Next
            ' Second cylindre, de 3 à 8 : rayon 0.75, centre -0.25
            Egaux({0.5, -0.5, 0, 1}, d(244 * 3).X, d(244 * 3).Y, d(244 * 3).Z, d(244 * 3 + 2).X)
        End Using
    End Sub

    <Fact>
    Public Sub Fourche_LeMaillageSuitLesPointes()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.Pièce3ToolStripMenuItem)
        Glisser(f, 120, 79, 140, 100)
        Glisser(f, 416, 388, 430, 388)
        Dim fichier As String = IO.Path.Combine(Plan_3D.My.MyProject.Application.Info.DirectoryPath, "fourche.asc")
        ' The face count comes from the same mesh file the program ships, counting lines that end
        ' in ",-1,", so the test follows that file rather than a fixed number.
        Dim nbFaces As Integer = IO.File.ReadAllLines(fichier).Count(Function(l) l.EndsWith(",-1,"))
        Using v As visionneuse = NouvelleVisionneuse()
            Assert.Equal(nbFaces, Champ(v, "nbretri"))
            Dim d = Sommets(v).Take(nbFaces * 3).ToArray()
            Dim p1 As Plan_3D.Form1.coord = f.Point(1)
            Dim p2 As Plan_3D.Form1.coord = f.Point(2)
            For Each pointe In {({p1.x, p1}), ({p1.x + 18.9986, p1}), ({p2.x, p2}), ({p2.x - 19, p2})}
                Dim x As Double = pointe(0), p As Plan_3D.Form1.coord = pointe(1)
                ' The viewer divides the coordinates by 300 here and keeps the signs of y and z,
                ' unlike the cube, so each tip and its neighbour 19 units inward must appear at
                ' the tip's dragged y and z.
                Assert.Contains(d, Function(s) Math.Abs(s.X - x / 300) < 0.0001 AndAlso Math.Abs(s.Y - p.y / 300) < 0.0001 AndAlso Math.Abs(s.Z - p.z / 300) < 0.0001)
            Next
            ' x 0 and 650 are where the tips stood before the drags, at screen x 120 and about 416
            ' on the 0.455 scale, so no vertex may remain there.
            Assert.DoesNotContain(d, Function(s) s.X = 0 OrElse Math.Abs(s.X - 650 / 300) < 0.0001)
        End Using
    End Sub

    <Fact>
    Public Sub Visionneuse_RelitLaPieceToutesLes30Images()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        Using v As visionneuse = NouvelleVisionneuse()
            ' La face 4 finit sur le coin 7, glissé après l'ouverture
            Glisser(f, 200, 200, 240, 180)
            ' The buffer in use before the 30th frame, kept so the test can show later that it was
            ' released.
            Dim ancien As VertexBuffer = Champ(v, "vertexBuffer")
            For image As Integer = 1 To 29
                Appeler(v, "Render")
            Next
            ' After 29 frames the buffer still holds corner 7's old x of 1, so the drag made after
            ' opening is not seen yet.
            Assert.Equal(1, Sommets(v)(11).X)
            Appeler(v, "Render")
            Assert.Equal(1.4, Sommets(v)(11).X, 4)
            ' Le tampon remplacé est libéré
            Assert.Throws(Of ObjectDisposedException)(Function() ancien.Lock(0, LockFlags.None))
        End Using
    End Sub

    <Fact>
    Public Sub Visionneuse_ClavierEtSouris()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        Using v As visionneuse = NouvelleVisionneuse()
            Dim touches As String = "zwsqSQZW"
            Dim champs() As String = {"anglesourisbeta", "anglesourisbeta", "anglesourisalpha", "anglesourisalpha",
                                      "anglesourisalpha", "anglesourisalpha", "zoommanu", "zoommanu"}
            Dim pas() As Double = {-0.1, 0.1, -0.1, 0.1, -0.1, 0.1, 0.2, -0.2}
            For k As Integer = 0 To 7
                ' Each key is pressed once and must change only its field by its step; the two
                ' zoom keys cancel out, so the zoom is back where it started before the mouse
                ' part.
                Dim avant As Single = Champ(v, champs(k))
                Touche(v, touches(k))
                Assert.Equal(avant + pas(k), Champ(v, champs(k)), 4)
            Next

            ' Bouton gauche : 170 px à droite pour un zoom de -5 déplacent de -1
            Glisser(v, 100, 100, 270, 100, MouseButtons.Left)
            Assert.Equal(-1, Champ(v, "dplctx"), 4)
            ' Bouton droit : 150 px vers le bas retirent 0.1 au zoom
            Glisser(v, 100, 100, 100, 250, MouseButtons.Right)
            ' The zoom was -5 after the keys, and 150 px downward take 0.1 off it, giving -5.1.
            Assert.Equal(-5.1, Champ(v, "zoommanu"), 4)
            ' Bouton du milieu : 0.02 rad par pixel
            Dim alpha As Single = Champ(v, "anglesourisalpha")
            Dim beta As Single = Champ(v, "anglesourisbeta")
            Glisser(v, 100, 100, 110, 105, MouseButtons.Middle)
            ' The drag moves 10 px in x and 5 px in y; alpha changes by 5 × 0.02 = 0.1 and beta by
            ' 10 × 0.02 = 0.2, so alpha follows vertical movement and beta horizontal movement,
            ' both with a negative sign.
            Egaux({alpha - 0.1, beta - 0.2}, Champ(v, "anglesourisalpha"), Champ(v, "anglesourisbeta"))
            ' Relâchés, les boutons ne font plus rien
            Souris(v, "MouseMove", 300, 300)
            Egaux({-1, -5.1, alpha - 0.1}, Champ(v, "dplctx"), Champ(v, "zoommanu"), Champ(v, "anglesourisalpha"))

            ' Réduite, elle ne dessine plus
            v.WindowState = FormWindowState.Minimized
            Appeler(v, "OnResize", EventArgs.Empty)
            ' CptMajVerts counts the frames that were drawn, so an unchanged value after Render
            ' shows a minimized viewer skips drawing.
            Dim images As Integer = Champ(v, "CptMajVerts")
            Appeler(v, "Render")
            Assert.Equal(images, Champ(v, "CptMajVerts"))
        End Using
    End Sub

    <Fact>
    Public Sub VoirLe3D_OuvreLaVisionneuseQueEchapFerme()
        Dim f As Plan_3D.Form1 = Piece(Function(p) p.InitialiserPièce1ToolStripMenuItem)
        Dim ouverte As visionneuse = Nothing
        Dim fermee As Boolean
        ' The timer fires inside the viewer's own loop, about 300 ms after the click, because
        ' PerformClick blocks until that loop ends.
        Using minuterie As New Timer With {.Interval = 300}
            AddHandler minuterie.Tick, Sub()
                                           minuterie.Stop()
                                           ouverte = Application.OpenForms.OfType(Of visionneuse)().First()
                                           Touche(ouverte, ChrW(27))
                                           ' IsDisposed is read right after Escape, so closing
                                           ' must dispose the viewer during the key press itself;
                                           ' the extra Dispose afterwards only makes sure the form
                                           ' is released.
                                           fermee = ouverte.IsDisposed
                                           ouverte.Dispose()
                                       End Sub
            minuterie.Start()
            ' Ne revient qu'une fois la boucle de visionneuse.Main finie
            f.DToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal("Visionneuse 3D", ouverte.Text)
        Assert.True(fermee)
        ' Closing the viewer must leave the main form shown.
        Assert.True(f.Visible)
    End Sub

End Class
