''' <summary>
''' Drives the program as a user would: the main form is the default instance that the viewer reads,
''' and mouse and key events go through the forms' own On... methods, which raise their handlers.
''' </summary>
Module Outils
    Const Cache As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A new main form, shown, as the VB application framework starts it.</summary>
    Function Principale() As Plan_3D.Form1
        Plan_3D.My.MyProject.Forms.Form1 = Nothing
        Dim f As Plan_3D.Form1 = Plan_3D.My.MyProject.Forms.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>A new main form on which the user chose a part from the menu.</summary>
    Function Piece(ByVal menu As Func(Of Plan_3D.Form1, ToolStripMenuItem)) As Plan_3D.Form1
        Dim f As Plan_3D.Form1 = Principale()
        menu(f).PerformClick()
        Return f
    End Function

    Sub Souris(ByVal c As Control, ByVal evenement As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal bouton As MouseButtons = MouseButtons.Left)
        Appeler(c, "On" & evenement, New MouseEventArgs(bouton, 1, x, y, 0))
    End Sub

    ''' <summary>Press at (x0, y0), move to (x1, y1) and release there.</summary>
    Sub Glisser(ByVal c As Control, ByVal x0 As Integer, ByVal y0 As Integer, ByVal x1 As Integer, ByVal y1 As Integer, Optional ByVal bouton As MouseButtons = MouseButtons.Left)
        Souris(c, "MouseDown", x0, y0, bouton)
        Souris(c, "MouseMove", x1, y1, bouton)
        Souris(c, "MouseUp", x1, y1, bouton)
    End Sub

    Sub Touche(ByVal c As Control, ByVal caractere As Char)
        Appeler(c, "OnKeyPress", New KeyPressEventArgs(caractere))
    End Sub

    Sub Appeler(ByVal o As Object, ByVal nom As String, ByVal ParamArray arguments() As Object)
        Dim t As Type = o.GetType()
        Do While t.GetMethod(nom, Cache Or BindingFlags.DeclaredOnly) Is Nothing
            t = t.BaseType
        Loop
        t.GetMethod(nom, Cache Or BindingFlags.DeclaredOnly).Invoke(o, arguments)
    End Sub

    Function Champ(ByVal o As Object, ByVal nom As String) As Object
        Return o.GetType().GetField(nom, Cache).GetValue(o)
    End Function

    ''' <summary>The vertices of the viewer's current vertex buffer.</summary>
    Function Sommets(ByVal v As visionneuse) As CustomVertex.PositionNormalColored()
        Return CType(Champ(v, "vertexBuffer"), VertexBuffer).Lock(0, LockFlags.None)
    End Function

    ''' <summary>A viewer whose device and vertex buffer are made from the main form's state.</summary>
    Function NouvelleVisionneuse() As visionneuse
        Dim v As New visionneuse()
        Assert.True(v.InitializeGraphics())
        Return v
    End Function

    ''' <summary>What the screen shows of the form's client area.</summary>
    Function Ecran(ByVal f As Form) As Bitmap
        Application.DoEvents()
        Dim image As New Bitmap(f.ClientSize.Width, f.ClientSize.Height)
        Using g As Graphics = Graphics.FromImage(image)
            g.CopyFromScreen(f.PointToScreen(New Point(0, 0)), New Point(0, 0), f.ClientSize)
        End Using
        Return image
    End Function

    Function EstBlanc(ByVal c As Color) As Boolean
        Return c.R = 255 AndAlso c.G = 255 AndAlso c.B = 255
    End Function

    ''' <summary>True where a black line passes within one pixel of (x, y); the grid's beige is not one.</summary>
    Function Trace(ByVal image As Bitmap, ByVal x As Integer, ByVal y As Integer) As Boolean
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If image.GetPixel(x + dx, y + dy).R < 200 Then Return True
            Next
        Next
        Return False
    End Function

    Sub Egaux(ByVal attendu() As Double, ByVal ParamArray obtenu() As Single)
        Assert.Equal(attendu.Length, obtenu.Length)
        For k As Integer = 0 To attendu.Length - 1
            Assert.Equal(attendu(k), obtenu(k), 3)
        Next
    End Sub
End Module
