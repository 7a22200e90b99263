' Builds a triangle mesh of one of three solids, chosen by Form1.numPiece, and shows it with
' Managed Direct3D in a window the user can rotate, pan and zoom. The three solids are a mesh read
' from fourche.asc, two cylinders sized from Form1.Point, or Form1's own face list.
' InitializeGraphics creates the device, and OnCreateDevice then allocates the vertex buffer,
' which OnCreateVertexBuffer fills while counting triangles into nbretri for Render to draw. Main
' loops over Render and DoEvents; Render rebuilds the buffer every 30 frames so changes in Form1's
' data show up. Mouse and key handlers only change the angle, zoom and pan fields that
' SetupMatrices reads on each frame.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D


Namespace viewerdirect3d
''' <summary>
''' The form is both the Direct3D render target and the holder of all view state; ProdVect also
''' passes its results back through fields of this class.
''' </summary>
Public Class visionneuse

#Region "déclaration des variables"
    ''' <summary>
    ''' Stays Nothing until InitializeGraphics succeeds; Render, SetupLights and SetupMatrices use
    ''' it without checking, so they must run only after that.
    ''' </summary>
    Dim device As Microsoft.DirectX.Direct3D.Device = Nothing
    'Objet device (Microsoft.DirectX.Direct3D)
    'Our rendering device
    Dim vertexBuffer As Microsoft.DirectX.Direct3D.VertexBuffer = Nothing
    Dim texture As Microsoft.DirectX.Direct3D.Texture = Nothing
    ''' <summary>
    ''' Filled in InitializeGraphics before the device is created and handed to its constructor.
    ''' </summary>
    Dim presentParams As New Microsoft.DirectX.Direct3D.PresentParameters()
    ''' <summary>
    ''' Set by OnResize; while True, Render returns before touching the device.
    ''' </summary>
    Dim pause As Boolean = False
    ''' <summary>
    ''' Number of triangles written by the last OnCreateVertexBuffer pass; Render draws exactly this
    ''' many, reading 3 × nbretri vertices from the start of the buffer.
    ''' </summary>
    Dim nbretri As Integer
    Dim cosalpha, sinalpha, cosbeta, sinbeta As Single
    Dim xinit, yinit, zinit, xfinal, yfinal, zfinal As Single
    ''' <summary>
    ''' Output of ProdVect: the unit normal of the last triangle passed in, read right after each
    ''' call before the next call overwrites it.
    ''' </summary>
    Dim u, v, w As Single
    ''' <summary>
    ''' Radians; SetupMatrices uses alpha as the rotation about Z and beta as the rotation about Y,
    ''' and wraps both into (−2π, 2π) on each frame.
    ''' </summary>
    Dim anglesourisalpha As Single
    Dim anglesourisbeta As Single
    ''' <summary>
    ''' Mouse position at the previous move event of a middle-button drag, so rotation is applied
    ''' per step rather than from the press point.
    ''' </summary>
    Dim tracesourisx As Integer
    Dim tracesourisy As Integer
    Private listecoordsolide(300, 500, 2, 3) As Double
    Private listenomsolide(300) As String
    Private listenbliaisonsolide(300) As String
    Dim couleurs1 As Single
    Dim couleurs2 As Single
    Dim facteurechelle As Single
    ''' <summary>
    ''' Added to the camera's Z: the eye sits at z = zoommanu − 10, so the starting value −5 puts it
    ''' at z = −15; larger values move it toward the origin. It also scales the pan speed.
    ''' </summary>
    Dim zoommanu As Single
    Dim zoommanuinit As Single
    ''' <summary>
    ''' Pan offsets added to the look-at target; each mouse move recomputes them from the press
    ''' position, so they do not build up across separate drags.
    ''' </summary>
    Dim dplctx As Single
    ''' <summary>
    ''' Mouse position at button press, the origin used by both pan and zoom drags.
    ''' </summary>
    Dim dplctxinit As Single
    Dim dplcty As Single
    Dim dplctyinit As Single
    ''' <summary>
    ''' One flag per mouse button, set on press and cleared on release of that same button; more
    ''' than one may be set at once, and each move event applies all that are set.
    ''' </summary>
    Dim clicencours As Boolean
    Dim cliczoomencours As Boolean
    Dim clicrotation As Boolean
    ''' <summary>
    ''' Frames drawn since the last buffer rebuild; Render rebuilds and resets it to 0 when it
    ''' reaches 30.
    ''' </summary>
    Dim CptMajVerts As Integer

#End Region

    ''' <summary>
    ''' The client area is square to match the aspect ratio of 1.0 given to the projection in
    ''' SetupMatrices, so the model is not stretched.
    ''' </summary>
    Sub New()
        Me.ClientSize = New System.Drawing.Size(450, 450)
        Me.Text = "Visionneuse 3D"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
    End Sub

    ''' <summary>
    ''' Returns False only when a DirectXException is raised, which Main turns into a message box.
    ''' On success the first device setup has already run, because the device exists before any
    ''' event handler is attached.
    ''' </summary>
    Public Function InitializeGraphics() As Boolean
        Try
            presentParams.Windowed = True
            presentParams.SwapEffect = Microsoft.DirectX.Direct3D.SwapEffect.Discard
            'The depth buffer will be automatically created for us
            presentParams.EnableAutoDepthStencil = True
            presentParams.AutoDepthStencilFormat = DepthFormat.D16
            ' Hardware device drawing into this form, with vertices transformed in software.
            device = New Microsoft.DirectX.Direct3D.Device(0, Microsoft.DirectX.Direct3D.DeviceType.Hardware, Me, _
                              Microsoft.DirectX.Direct3D.CreateFlags.SoftwareVertexProcessing, presentParams)


            ' Direct3D restores default render states after a reset, so OnResetDevice must run
            ' again on each reset to turn culling off and lighting and the Z buffer back on.
            AddHandler device.DeviceReset, AddressOf Me.OnResetDevice



            ' Called directly because the device was built before any handler could be attached to
            ' a creation event.
            OnCreateDevice(Me.device, Nothing)
            OnResetDevice(device, Nothing)
            pause = False
            Return True
        Catch e As DirectXException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Capacity is 100000 vertices, that is at most 33333 triangles across all branches of
    ''' OnCreateVertexBuffer. The buffer is in the default pool, and its Created handler refills it
    ''' when it is recreated.
    ''' </summary>
    Public Sub OnCreateDevice(ByVal sender As Object, ByVal e As EventArgs)
        Dim device As Microsoft.DirectX.Direct3D.Device = sender
        'Create our vertexbuffer
        vertexBuffer = New VertexBuffer(GetType(Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored), 100000, _
                                            device, 0, Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored.Format, _
                                            Microsoft.DirectX.Direct3D.Pool.Default)

        'Add an event handler for the created event.
        AddHandler vertexBuffer.Created, AddressOf Me.OnCreateVertexBuffer
        'Call the vertex buffer event handler ourselves, don't wait for a reset call.
        OnCreateVertexBuffer(vertexBuffer, Nothing)

        ' With these values the eye starts at z = −15 (see zoommanu).
        zoommanuinit = -5
        zoommanu = -5
    End Sub
    ''' <summary>
    ''' Re-applied after every reset. Lighting makes the normals computed by ProdVect decide
    ''' shading, and the Z buffer uses the 16-bit depth surface asked for in InitializeGraphics.
    ''' </summary>
    Public Sub OnResetDevice(ByVal sender As Object, ByVal e As EventArgs)
        Dim device As Microsoft.DirectX.Direct3D.Device = sender
        ' With culling off, triangles are drawn whatever their vertex order, so both faces of
        ' every triangle are visible.
        device.RenderState.CullMode = Microsoft.DirectX.Direct3D.Cull.None
        device.RenderState.Lighting = True
        device.RenderState.ZBufferEnable = True
    End Sub

    ''' <summary>
    ''' The fourche.asc fields are kept as strings and turned into numbers by implicit conversion,
    ''' which follows the current culture; forcing a dot separator lets values such as 1.5 parse the
    ''' same on any locale. The change applies to the calling thread.
    ''' </summary>
    Public Sub ForceDot()
        'Récupère le séparateur decimal américain
        Dim DecimalSeparator As String
        Dim objCurrentCulture As Object

        'Get the system information of the number format
        DecimalSeparator = System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator

        'If it's already "." then don't change it
        If DecimalSeparator = "." Then Exit Sub

        'Copy the value of the current culture of the apps to the other side, 
        'not just to have a reference.
        objCurrentCulture = System.Windows.Forms.Application.CurrentCulture.Clone()
        'Change the system information data
        objCurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        'Set the application culture.
        System.Windows.Forms.Application.CurrentCulture = objCurrentCulture
    End Sub

    ''' <summary>
    ''' Locks the buffer, resets nbretri, writes triangles for the branch matching Form1.numPiece,
    ''' then unlocks. Triangle k always takes slots 3k, 3k+1 and 3k+2, with one normal copied to all
    ''' three vertices, so shading is flat. If numPiece is not 1, 2 or 3, nbretri stays 0 and Render
    ''' draws nothing.
    ''' </summary>
    Public Sub OnCreateVertexBuffer(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Object
        Dim vertexBuffer As Microsoft.DirectX.Direct3D.VertexBuffer = sender

        Dim data() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored
        ' A size of 0 locks the whole buffer, so data has 100000 entries and every index written
        ' below must stay under that.
        data = vertexBuffer.Lock(0, Microsoft.DirectX.Direct3D.LockFlags.None)

        ' Must run before any field of fourche.asc is converted to a number.
        ForceDot()

        ' Each rebuild starts over at slot 0, so triangles from earlier passes are overwritten
        ' rather than added to.
        nbretri = 0


        ' Reads fourche.asc twice: the first pass collects vertex lines, and the second turns
        ' lines ending in ",-1," into triangles that index those vertices.
        If Form1.numPiece = 3 Then
            '********TRAITEMENT DE LA FOURCHE                              **************
            '********************************************************
            Dim coord_fourche_fileName As String
            Dim i1 As Object
            ' Counts vertex lines only, so the first vertex line gets index 0, matching the
            ' indices read from face lines in the second pass.
            i1 = 0
            ' Room for 10001 vertices per axis.
            Dim fourcheX(10000) As String
            Dim fourcheY(10000) As String
            Dim fourcheZ(10000) As String
            Dim lignefourche As String
            Dim LInstr1 As Single
            Dim LLen1 As Single
            coord_fourche_fileName = My.Application.Info.DirectoryPath & "\fourche.asc"
            FileOpen(1, coord_fourche_fileName, OpenMode.Input)
            ' Each line first loses everything up to and including its first space.
            Do While Not EOF(1)
                lignefourche = LineInput(1)
                LLen1 = Len(lignefourche)
                LInstr1 = InStr(lignefourche, " ")
                lignefourche = Strings.Right(lignefourche, LLen1 - LInstr1)
                LLen1 = Len(lignefourche)
                'Optimisation creux de fourche
                If Strings.Right(lignefourche, 4) <> ",-1," Then
                    ' Trace for a remaining text "1.5 2 3,": X = "1.5 " (the space is kept), the
                    ' rest is "2 3,", Y = "2 ", and Z = "3" after dropping the final character.
                    LInstr1 = InStr(lignefourche, " ")
                    fourcheX(i1) = Strings.Left(lignefourche, LInstr1)
                    lignefourche = Strings.Right(lignefourche, LLen1 - LInstr1)
                    LLen1 = Len(lignefourche)
                    LInstr1 = InStr(lignefourche, " ")
                    fourcheY(i1) = Strings.Left(lignefourche, LInstr1)
                    lignefourche = Strings.Right(lignefourche, LLen1 - LInstr1)
                    LLen1 = Len(lignefourche)
                    fourcheZ(i1) = Strings.Left(lignefourche, LLen1 - 1)
                    ' Vertices whose X equals one of four exact values are moved onto
                    ' Form1.Point(1) or Point(2), two of them shifted along X by 18.9986 or −19;
                    ' every other vertex keeps its file coordinates.
                    If fourcheX(i1) = 0 Then
                        fourcheX(i1) = Form1.Point(1).x
                        fourcheY(i1) = Form1.Point(1).y
                        fourcheZ(i1) = Form1.Point(1).z
                    End If
                    If fourcheX(i1) = 18.9986 Then
                        fourcheX(i1) = Form1.Point(1).x + 18.9986
                        fourcheY(i1) = Form1.Point(1).y
                        fourcheZ(i1) = Form1.Point(1).z
                    End If
                    If fourcheX(i1) = 650 Then
                        fourcheX(i1) = Form1.Point(2).x
                        fourcheY(i1) = Form1.Point(2).y
                        fourcheZ(i1) = Form1.Point(2).z
                    End If
                    If fourcheX(i1) = 631.001 Then
                        fourcheX(i1) = Form1.Point(2).x - 19
                        fourcheY(i1) = Form1.Point(2).y
                        fourcheZ(i1) = Form1.Point(2).z
                    End If

                    ' Every coordinate is divided by 300 into view units, for example 600 becomes
                    ' 2; the result is stored back as a string, so the dot separator matters on
                    ' both conversions.
                    fourcheX(i1) = fourcheX(i1) / 300
                    fourcheY(i1) = fourcheY(i1) / 300
                    fourcheZ(i1) = fourcheZ(i1) / 300
                    i1 = i1 + 1

                End If
            Loop
            FileClose(1)

            '*************EVACUATION DE LA FOURCHE                             *************                
            '*******************************************************
            Dim lignecoord As String
            Dim numA As Object
            Dim numB As Object
            Dim numC As Object
            Dim LInstrcoord As Single
            Dim LLencoord As Single
            ' File number 1 can be reused because the first pass closed it.
            FileOpen(1, coord_fourche_fileName, OpenMode.Input)
            couleurs2 = Color.Violet.ToArgb
            Do While Not EOF(1)
                lignecoord = LineInput(1)

                LLencoord = Len(lignecoord)
                LInstrcoord = InStr(lignecoord, " ")
                lignecoord = Strings.Right(lignecoord, LLencoord - LInstrcoord)
                LLencoord = Len(lignecoord)
                'Optimisation creux de fourche
                If Strings.Right(lignecoord, 4) = ",-1," Then
                    LInstrcoord = InStr(lignecoord, ",")
                    numA = Strings.Left(lignecoord, LInstrcoord - 1)
                    lignecoord = Strings.Right(lignecoord, LLencoord - LInstrcoord)
                    LInstrcoord = InStr(lignecoord, ",")
                    LLencoord = Len(lignecoord)
                    numB = Strings.Left(lignecoord, LInstrcoord - 1)
                    lignecoord = Strings.Right(lignecoord, LLencoord - LInstrcoord)
                    LInstrcoord = InStr(lignecoord, ",")
                    LLencoord = Len(lignecoord)

                    numC = Strings.Left(lignecoord, LInstrcoord - 1)
                    data(nbretri * 3).X = fourcheX(numA)
                    data(nbretri * 3).Y = fourcheY(numA)
                    data(nbretri * 3).Z = fourcheZ(numA)
                    data(nbretri * 3).Color = couleurs2
                    data(nbretri * 3 + 1).X = fourcheX(numB)
                    data(nbretri * 3 + 1).Y = fourcheY(numB)
                    data(nbretri * 3 + 1).Z = fourcheZ(numB)
                    data(nbretri * 3 + 1).Color = couleurs2
                    data(nbretri * 3 + 2).X = fourcheX(numC)
                    data(nbretri * 3 + 2).Y = fourcheY(numC)
                    data(nbretri * 3 + 2).Z = fourcheZ(numC)
                    data(nbretri * 3 + 2).Color = couleurs2


                    ' Passing the vertices in order A, B, C gives the normal (C − A) × (B − A);
                    ' see ProdVect.
                    ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                    data(nbretri * 3).Normal = New Vector3(u, v, w)
                    data(nbretri * 3 + 1).Normal = New Vector3(u, v, w)
                    data(nbretri * 3 + 2).Normal = New Vector3(u, v, w)
                    nbretri = nbretri + 1


                End If
            Loop
            FileClose(1)
        End If
        ' Builds two violet cylinders whose axes run along X. The first has radius r = (Point(1).y
        ' − Point(2).y) / 2 and centre y halfway between those points, and spans Point(1).x to
        ' Point(4).x; the second does the same with Point(3)/Point(6) and Point(3).x to
        ' Point(8).x. Y is negated, as in the Form1 face branch.
        If Form1.numPiece = 2 Then
            couleurs2 = Color.Violet.ToArgb
            Dim r As Object
            Dim N As Object
            Dim pas As Object
            Dim centre As Object
            ' Example: Point(1).y = 10 and Point(2).y = 4 give r = 3 and centre = 7, so at i = 0
            ' the rim point is y = −10, z = 0, and at i = 15 (90°) it is y = −7, z = 3.
            r = (Form1.Point(1).y - Form1.Point(2).y) / 2
            N = 60
            ' With N = 60 each step is 2π/60 ≈ 0.1047 rad (6°).
            pas = 2 * Math.PI / N
            centre = (Form1.Point(1).y - Form1.Point(2).y) / 2 + Form1.Point(2).y
            ' i runs 0 to N inclusive, so 61 side segments are made, and the one at i = 60 covers
            ' the same angles as i = 0. Each segment is a quad split into two triangles, giving
            ' 122 side triangles per cylinder.
            For i = 0 To N
                data(nbretri * 3).X = Form1.Point(1).x
                data(nbretri * 3).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3).Z = r * Math.Sin(i * pas)
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(1).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(4).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ' The first two vertices are swapped in the call, which reverses the sign of the
                ' computed normal compared with passing them in order.
                ProdVect(data(nbretri * 3 + 1).X, data(nbretri * 3).X, data(nbretri * 3 + 2).X, data(nbretri * 3 + 1).Y, data(nbretri * 3).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3 + 1).Z, data(nbretri * 3).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 1).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 2).Normal = New Vector3(u, v, w)
                nbretri = nbretri + 1

                data(nbretri * 3 + 1).X = Form1.Point(4).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3).X = Form1.Point(4).x
                data(nbretri * 3).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3).Z = r * Math.Sin(i * pas)
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(1).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                ' This second triangle of the quad gets the computed normal with its Y part
                ' negated.
                data(nbretri * 3).Normal = New Vector3(u, -v, w)
                data(nbretri * 3 + 1).Normal = New Vector3(u, -v, w)
                data(nbretri * 3 + 2).Normal = New Vector3(u, -v, w)
                nbretri = nbretri + 1
            Next i
            couleurs2 = Color.Violet.ToArgb
            ' Cap fans: each step adds one triangle from the axis point (x, −centre, 0) to two rim
            ' points at each end, 122 cap triangles per cylinder. Their normals are fixed at −X
            ' for the first end and +X for the second instead of being taken from u, v, w.
            For i = 0 To N
                data(nbretri * 3).X = Form1.Point(1).x
                data(nbretri * 3).Y = -centre
                data(nbretri * 3).Z = 0
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(1).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(1).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(-1, 0, 0)
                data(nbretri * 3 + 1).Normal = New Vector3(-1, 0, 0)
                data(nbretri * 3 + 2).Normal = New Vector3(-1, 0, 0)
                nbretri = nbretri + 1
                data(nbretri * 3).X = Form1.Point(4).x
                data(nbretri * 3).Y = -centre
                data(nbretri * 3).Z = 0
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(4).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(4).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(1, 0, 0)
                data(nbretri * 3 + 1).Normal = New Vector3(1, 0, 0)
                data(nbretri * 3 + 2).Normal = New Vector3(1, 0, 0)
                nbretri = nbretri + 1
            Next i

            ' Second cylinder; its triangle count is the same as the first, so piece 2 totals 488
            ' triangles, or 1464 vertices.
            r = (Form1.Point(3).y - Form1.Point(6).y) / 2
            N = 60
            pas = 2 * Math.PI / N
            centre = (Form1.Point(3).y - Form1.Point(6).y) / 2 + Form1.Point(6).y
            couleurs2 = Color.Violet.ToArgb
            For i = 0 To N
                data(nbretri * 3).X = Form1.Point(3).x
                data(nbretri * 3).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3).Z = r * Math.Sin(i * pas)
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(3).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(8).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 1).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 2).Normal = New Vector3(u, v, w)
                nbretri = nbretri + 1

                data(nbretri * 3 + 1).X = Form1.Point(8).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3).X = Form1.Point(8).x
                data(nbretri * 3).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3).Z = r * Math.Sin(i * pas)
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(3).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ' As in the first cylinder the arguments are swapped, but here the result is used
                ' with no component negated.
                ProdVect(data(nbretri * 3 + 1).X, data(nbretri * 3).X, data(nbretri * 3 + 2).X, data(nbretri * 3 + 1).Y, data(nbretri * 3).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3 + 1).Z, data(nbretri * 3).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 1).Normal = New Vector3(u, v, w)
                data(nbretri * 3 + 2).Normal = New Vector3(u, v, w)
                nbretri = nbretri + 1
            Next i

            couleurs2 = Color.Violet.ToArgb
            For i = 0 To N
                data(nbretri * 3).X = Form1.Point(3).x
                data(nbretri * 3).Y = -centre
                data(nbretri * 3).Z = 0
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(3).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(3).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(-1, 0, 0)
                data(nbretri * 3 + 1).Normal = New Vector3(-1, 0, 0)
                data(nbretri * 3 + 2).Normal = New Vector3(-1, 0, 0)
                nbretri = nbretri + 1
                data(nbretri * 3).X = Form1.Point(8).x
                data(nbretri * 3).Y = -centre
                data(nbretri * 3).Z = 0
                data(nbretri * 3).Color = couleurs2
                data(nbretri * 3 + 1).X = Form1.Point(8).x
                data(nbretri * 3 + 1).Y = -(centre + r * Math.Cos(i * pas))
                data(nbretri * 3 + 1).Z = r * Math.Sin(i * pas)
                data(nbretri * 3 + 1).Color = couleurs2
                data(nbretri * 3 + 2).X = Form1.Point(8).x
                data(nbretri * 3 + 2).Y = -(centre + r * Math.Cos((i + 1) * pas))
                data(nbretri * 3 + 2).Z = r * Math.Sin((i + 1) * pas)
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(1, 0, 0)
                data(nbretri * 3 + 1).Normal = New Vector3(1, 0, 0)
                data(nbretri * 3 + 2).Normal = New Vector3(1, 0, 0)
                nbretri = nbretri + 1
            Next i
        End If


        ' Form1.Face is read from index 1 while slots start at 0, hence Face(nbretri + 1); each
        ' face's indexPt1..3 select entries of Form1.Point, and Y and Z are negated.
        If Form1.numPiece = 1 Then
            ' The body advances nbretri once and Next advances it again, so each pass emits two
            ' faces. With an odd NbFace, the last pass stops after its first face, so nbretri ends
            ' equal to NbFace.
            For nbretri = 0 To Form1.NbFace - 1
                couleurs2 = Color.Violet.ToArgb
                data(nbretri * 3).X = Form1.Point(Form1.Face(nbretri + 1).indexPt1).x
                data(nbretri * 3).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt1).y
                data(nbretri * 3).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt1).z
                data(nbretri * 3).Color = couleurs2

                data(nbretri * 3 + 1).X = Form1.Point(Form1.Face(nbretri + 1).indexPt2).x
                data(nbretri * 3 + 1).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt2).y
                data(nbretri * 3 + 1).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt2).z
                data(nbretri * 3 + 1).Color = couleurs2

                data(nbretri * 3 + 2).X = Form1.Point(Form1.Face(nbretri + 1).indexPt3).x
                data(nbretri * 3 + 2).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt3).y
                data(nbretri * 3 + 2).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt3).z
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                ' Each normal component is replaced by its absolute value, so (−0.6, 0, 0.8)
                ' becomes (0.6, 0, 0.8) and no component is negative.
                data(nbretri * 3).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
                data(nbretri * 3 + 1).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
                data(nbretri * 3 + 2).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
                nbretri = nbretri + 1
                ' Stops once every face is written, so Face(NbFace + 1) is never read.
                If nbretri = Form1.NbFace Then Exit For

                data(nbretri * 3).X = Form1.Point(Form1.Face(nbretri + 1).indexPt1).x
                data(nbretri * 3).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt1).y
                data(nbretri * 3).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt1).z
                data(nbretri * 3).Color = couleurs2

                data(nbretri * 3 + 1).X = Form1.Point(Form1.Face(nbretri + 1).indexPt2).x
                data(nbretri * 3 + 1).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt2).y
                data(nbretri * 3 + 1).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt2).z
                data(nbretri * 3 + 1).Color = couleurs2

                data(nbretri * 3 + 2).X = Form1.Point(Form1.Face(nbretri + 1).indexPt3).x
                data(nbretri * 3 + 2).Y = -Form1.Point(Form1.Face(nbretri + 1).indexPt3).y
                data(nbretri * 3 + 2).Z = -Form1.Point(Form1.Face(nbretri + 1).indexPt3).z
                data(nbretri * 3 + 2).Color = couleurs2

                ProdVect(data(nbretri * 3).X, data(nbretri * 3 + 1).X, data(nbretri * 3 + 2).X, data(nbretri * 3).Y, data(nbretri * 3 + 1).Y, data(nbretri * 3 + 2).Y, data(nbretri * 3).Z, data(nbretri * 3 + 1).Z, data(nbretri * 3 + 2).Z)
                data(nbretri * 3).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
                data(nbretri * 3 + 1).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
                data(nbretri * 3 + 2).Normal = New Vector3(Math.Abs(u), Math.Abs(v), Math.Abs(w))
            Next

        End If

        ' Must follow the Lock before the device can use the buffer for drawing.
        vertexBuffer.Unlock()
    End Sub

    Private Sub SetupMatrices()
        ' Keeps the angles bounded: 7.0 becomes about 0.7168. VB's Mod keeps the sign, so −7.0
        ' becomes about −0.7168.
        anglesourisalpha = anglesourisalpha Mod (2 * Math.PI)
        anglesourisbeta = anglesourisbeta Mod (2 * Math.PI)

        ' Direct3D multiplies row vectors, so vertices are turned about Z by alpha first and then
        ' about Y by beta.
        device.Transform.World = Matrix.RotationAxis(New Vector3(0, 0, 1), anglesourisalpha) * Matrix.RotationAxis(New Vector3(0, 1, 0), anglesourisbeta)

        ' The eye sits on the Z axis and looks at a target moved by the pan offsets; at start it
        ' is (0, 0, −15) looking at (0.5, 0.5, 1) with +Y up.
        device.Transform.View = Matrix.LookAtLH(New Vector3(0.0F, 0.0F, zoommanu - 10), New Vector3(dplctx + 0.5, dplcty + 0.5, 1), New Vector3(0, 1, 0))

        'Set the projection matrix with a field of view of Pi/15 and a near clipping plane of 1.0 and a far clipping plane of 100.0.
        device.Transform.Projection = Matrix.PerspectiveFovLH(Math.PI / 15, 1.0F, 1.0F, 100.0F)
    End Sub

    ''' <summary>
    ''' Does nothing while paused. Otherwise it clears colour and depth, sets lights and matrices,
    ''' rebuilds the buffer on every 30th frame from Form1's current data, draws the nbretri
    ''' triangles and presents the result.
    ''' </summary>
    Private Sub Render()

        If pause = True Then
            Exit Sub
        End If

        'Clear the backbuffer
        device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.WhiteSmoke, 1, 0)
        device.BeginScene()

        SetupLights()
        SetupMatrices()
        ' Frames 1 to 29 reuse the buffer; frame 30 rebuilds it and resets the counter, so the
        ' geometry can be up to 29 frames old.
        CptMajVerts = CptMajVerts + 1
        If CptMajVerts = 30 Then
            ' The old buffer is released before the new one replaces it, and the new one goes
            ' through the same handler and fill as in OnCreateDevice.
            vertexBuffer.Dispose()
            vertexBuffer = New VertexBuffer(GetType(Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored), 100000, _
                                               device, 0, Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored.Format, _
                                               Microsoft.DirectX.Direct3D.Pool.Default)

            'Add an event handler for the created event.
            AddHandler vertexBuffer.Created, AddressOf Me.OnCreateVertexBuffer
            'Call the vertex buffer event handler ourselves, don't wait for a reset call.
            OnCreateVertexBuffer(vertexBuffer, Nothing)
            CptMajVerts = 0
        End If
        ' Bound again on each frame because the buffer object can change in the step above.
        device.SetStreamSource(0, vertexBuffer, 0)
        device.VertexFormat = Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored.Format 'format du type de vertex
        ' The last argument counts triangles, not vertices.
        device.DrawPrimitives(Microsoft.DirectX.Direct3D.PrimitiveType.TriangleList, 0, nbretri)
        device.EndScene()
        device.Present()
    End Sub

    ''' <summary>
    ''' Redraws when Windows asks for a repaint, in addition to the Main loop.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Render()
    End Sub

    ''' <summary>
    ''' Keys are tested one by one and each changes a single field. Disposing on ESC makes
    ''' form.Created False, which ends the loop in Main. Lowercase z/w turn beta, s and q in either
    ''' case turn alpha, by 0.1 rad per press; uppercase Z/W zoom by 0.2 and do not rotate.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 27 Then
            'Si ESC alors quitte
            Dispose()
        End If
        If Asc(e.KeyChar) = 122 Then
            'si z
            anglesourisbeta = anglesourisbeta - 0.1
        End If
        If Asc(e.KeyChar) = 119 Then
            'si w
            anglesourisbeta = anglesourisbeta + 0.1
        End If
        If Asc(e.KeyChar) = 115 Or Asc(e.KeyChar) = 83 Then
            's
            anglesourisalpha = anglesourisalpha - 0.1
        End If
        If Asc(e.KeyChar) = 113 Or Asc(e.KeyChar) = 81 Then
            'q
            anglesourisalpha = anglesourisalpha + 0.1
        End If
        If Asc(e.KeyChar) = 90 Then
            'Z
            zoommanu = zoommanu + 0.2
        End If
        If Asc(e.KeyChar) = 87 Then
            'W
            zoommanu = zoommanu - 0.2
        End If

    End Sub

    ''' <summary>
    ''' Lights 0 and 2 are enabled and light 1 is disabled. Update commits each light's settings to
    ''' the device, so setting Direction before Type for light 2 does not matter.
    ''' </summary>
    Private Sub SetupLights()
        Dim col As Color = Color.White
        Dim material As Microsoft.DirectX.Direct3D.Material
        material = New Microsoft.DirectX.Direct3D.Material()
        material.Diffuse = col
        material.Ambient = col
        material.Specular = col

        'Set up a directional light
        device.Lights(0).Type = Microsoft.DirectX.Direct3D.LightType.Directional
        device.Lights(0).Diffuse = Color.White
        'On direction able light, we must manually direct the direction
        device.Lights(0).Direction = New Vector3(1, 0, 1)


        device.Lights(1).Type = Microsoft.DirectX.Direct3D.LightType.Directional
        device.Lights(1).Diffuse = Color.White
        'On direction able light, we must manually direct the direction
        device.Lights(1).Direction = New Vector3(1, 1, 0)


        device.Lights(2).Direction = New Vector3(0, 0, -1)


        device.Lights(2).Type = Microsoft.DirectX.Direct3D.LightType.Directional
        device.Lights(2).Diffuse = Color.White



        'Other types of lights available for use include Point and Spot.
        'Both of these light types require a position to be set instead of
        'a direction, and Spot lights also need a direction set as well.

        device.Lights(0).Update()
        device.Lights(0).Enabled = True


        device.Lights(1).Update()
        device.Lights(1).Enabled = False
        'then directional light
        device.Lights(2).Update()
        device.Lights(2).Enabled = True
        'This particular value gives a decent ambient tint to prevent unlit
        'sides from being totally black.
        device.RenderState.Ambient = Color.FromArgb(&H202020)

    End Sub

    ''' <summary>
    ''' While pause is True Render returns at once; the next resize that leaves the form visible and
    ''' not minimised clears it.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        pause = (Me.WindowState = FormWindowState.Minimized Or (Not Me.Visible))
    End Sub

    ''' <summary>
    ''' Entry point: the program draws frames only if graphics start. The loop calls Render as often
    ''' as it can, and DoEvents lets mouse, key and close events run between frames.
    ''' </summary>
    Shared Sub Main()
        Dim form As visionneuse = New visionneuse
        Dim res As Boolean
        res = form.InitializeGraphics()
        If res = False Then
            'Unable to initialize graphics
            MessageBox.Show("Initialisation de directX echouée.")
        Else
            form.Icon = My.Forms.visionneuse.Icon
            form.Show()

            ' Becomes False once the form is disposed, by ESC or by closing it, which ends the
            ' program.
            While form.Created
                form.Render()
                Application.DoEvents()
            End While
        End If
    End Sub

    ''' <summary>
    ''' The press position is stored for every button; left starts a pan, right a zoom and middle a
    ''' rotation.
    ''' </summary>
    Private Sub visionneuse_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        dplctxinit = e.X
        dplctyinit = e.Y
        If e.Button = MouseButtons.Left Then
            clicencours = True
        End If
        If e.Button = MouseButtons.Right Then
            cliczoomencours = True
        End If
        If e.Button = MouseButtons.Middle Then
            clicrotation = True
            tracesourisx = e.X
            tracesourisy = e.Y
        End If

    End Sub

    Private Sub visionneuse_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If clicencours = True Then
            ' The pan is taken from the press point: with zoommanu = −5, moving 170 px right gives
            ' dplctx = 170 × −5 / 850 = −1.0. The sign of zoommanu flips X, while Y uses its
            ' absolute value.
            dplctx = (e.X - dplctxinit) * zoommanu / (800 + 50)
            dplcty = (e.Y - dplctyinit) * Math.Abs(zoommanu) / (500 + 50)
        End If
        If cliczoomencours = True Then
            ' Measured from the press point, not the last event, so the zoom keeps changing on
            ' each move event while the mouse stays off the start row: 150 px below the start
            ' takes 0.1 from zoommanu on every event.
            zoommanu = zoommanu - (e.Y - dplctyinit) / (1500)
        End If
        If clicrotation Then
            ' Rotation is by steps: 0.02 rad per pixel since the last event, so 10 px to the right
            ' lowers beta by 0.2.
            anglesourisbeta = anglesourisbeta - (e.X - tracesourisx) * 0.02
            anglesourisalpha = anglesourisalpha - (e.Y - tracesourisy) * 0.02
            tracesourisx = e.X
            tracesourisy = e.Y
        End If
    End Sub

    Private Sub visionneuse_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        If e.Button = MouseButtons.Left Then
            clicencours = False
        End If
        If e.Button = MouseButtons.Right Then
            cliczoomencours = False
        End If
        If e.Button = MouseButtons.Middle Then
            clicrotation = False
        End If
    End Sub

    Private Sub visionneuse_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    ''' <summary>
    ''' Returns through u, v, w the unit vector (C − A) × (B − A), with A, B and C taken from the
    ''' same position in each coordinate triple. Example: A = (0,0,0), B = (1,0,0), C = (0,1,0)
    ''' gives (0, 0, −1). For a degenerate triangle the length is 0 and all three components become
    ''' NaN.
    ''' </summary>
    Sub ProdVect(ByVal xa As Single, ByVal xb As Single, ByVal xc As Single, ByVal ya As Single, ByVal yb As Single, ByVal yc As Single, ByVal za As Single, ByVal zb As Single, ByVal zc As Single) 'calcule du vecteur normal pour chaque plan
        Dim n As Object
        u = (yc - ya) * (zb - za) - (zc - za) * (yb - ya)
        v = (zc - za) * (xb - xa) - (xc - xa) * (zb - za)
        w = (xc - xa) * (yb - ya) - (yc - ya) * (xb - xa)
        n = ((u * u) + (v * v) + (w * w)) ^ 0.5
        u = u / n
        v = v / n
        w = w / n

    End Sub

End Class
End Namespace
