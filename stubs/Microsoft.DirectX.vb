' Stand-in for Managed DirectX 9 (Microsoft.DirectX and Microsoft.DirectX.Direct3D), a Windows
' renderer that no package registry serves and that cannot run here. It holds only the members
' that viewerdirect3d/visionneuse.vb calls. Vector3 and Matrix compute for real; VertexBuffer
' keeps a real array of its vertices until it is disposed; the device accepts every call and
' draws nothing, so the viewer window stays blank. No device is lost here, so DeviceReset and
' Created are never raised.

Namespace Microsoft.DirectX

    Public Class DirectXException
        Inherits Exception
    End Class

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX
            Y = valueY
            Z = valueZ
        End Sub
    End Structure

    ''' <summary>
    ''' 4 x 4 matrix for row vectors (v' = v × M), left-handed, as Direct3D uses it.
    ''' </summary>
    Public Structure Matrix
        Public M11, M12, M13, M14 As Single
        Public M21, M22, M23, M24 As Single
        Public M31, M32, M33, M34 As Single
        Public M41, M42, M43, M44 As Single

        Public Shared Function RotationAxis(ByVal axisRotation As Vector3, ByVal angle As Single) As Matrix
            Dim a As Vector3 = Normer(axisRotation)
            Dim c As Single = Math.Cos(angle)
            Dim s As Single = Math.Sin(angle)
            Dim t As Single = 1 - c
            Dim m As Matrix
            m.M11 = t * a.X * a.X + c : m.M12 = t * a.X * a.Y + s * a.Z : m.M13 = t * a.X * a.Z - s * a.Y
            m.M21 = t * a.X * a.Y - s * a.Z : m.M22 = t * a.Y * a.Y + c : m.M23 = t * a.Y * a.Z + s * a.X
            m.M31 = t * a.X * a.Z + s * a.Y : m.M32 = t * a.Y * a.Z - s * a.X : m.M33 = t * a.Z * a.Z + c
            m.M44 = 1
            Return m
        End Function

        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim zAxe As Vector3 = Normer(New Vector3(cameraTarget.X - cameraPosition.X, cameraTarget.Y - cameraPosition.Y, cameraTarget.Z - cameraPosition.Z))
            Dim xAxe As Vector3 = Normer(Vectoriel(cameraUpVector, zAxe))
            Dim yAxe As Vector3 = Vectoriel(zAxe, xAxe)
            Dim m As Matrix
            m.M11 = xAxe.X : m.M12 = yAxe.X : m.M13 = zAxe.X
            m.M21 = xAxe.Y : m.M22 = yAxe.Y : m.M23 = zAxe.Y
            m.M31 = xAxe.Z : m.M32 = yAxe.Z : m.M33 = zAxe.Z
            m.M41 = -Scalaire(xAxe, cameraPosition)
            m.M42 = -Scalaire(yAxe, cameraPosition)
            m.M43 = -Scalaire(zAxe, cameraPosition)
            m.M44 = 1
            Return m
        End Function

        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim echelleY As Single = 1 / Math.Tan(fieldOfViewY / 2)
            Dim m As Matrix
            m.M11 = echelleY / aspectRatio
            m.M22 = echelleY
            m.M33 = zfarPlane / (zfarPlane - znearPlane)
            m.M34 = 1
            m.M43 = -znearPlane * zfarPlane / (zfarPlane - znearPlane)
            Return m
        End Function

        Public Shared Operator *(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim a(,) As Single = left.Tableau()
            Dim b(,) As Single = right.Tableau()
            Dim p(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        p(i, j) += a(i, k) * b(k, j)
                    Next
                Next
            Next
            Dim m As Matrix
            m.M11 = p(0, 0) : m.M12 = p(0, 1) : m.M13 = p(0, 2) : m.M14 = p(0, 3)
            m.M21 = p(1, 0) : m.M22 = p(1, 1) : m.M23 = p(1, 2) : m.M24 = p(1, 3)
            m.M31 = p(2, 0) : m.M32 = p(2, 1) : m.M33 = p(2, 2) : m.M34 = p(2, 3)
            m.M41 = p(3, 0) : m.M42 = p(3, 1) : m.M43 = p(3, 2) : m.M44 = p(3, 3)
            Return m
        End Operator

        Private Function Tableau() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function Normer(ByVal a As Vector3) As Vector3
            Dim n As Single = Math.Sqrt(Scalaire(a, a))
            Return New Vector3(a.X / n, a.Y / n, a.Z / n)
        End Function

        Private Shared Function Scalaire(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Private Shared Function Vectoriel(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function
    End Structure

End Namespace

Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware = 1
    End Enum

    Public Enum CreateFlags
        SoftwareVertexProcessing = 32
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    Public Enum Cull
        None = 1
    End Enum

    Public Enum Pool
        [Default] = 0
    End Enum

    Public Enum Usage
        None = 0
    End Enum

    Public Enum LockFlags
        None = 0
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum PrimitiveType
        TriangleList = 4
    End Enum

    Public Enum LightType
        Directional = 3
    End Enum

    <Flags()> Public Enum VertexFormats
        Position = 2
        Normal = 16
        Diffuse = 64
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class Texture
    End Class

    Public Structure Material
        Public Diffuse As Color
        Public Ambient As Color
        Public Specular As Color
    End Structure

    Public Class CustomVertex
        Public Structure PositionNormalColored
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse
            Public X As Single
            Public Y As Single
            Public Z As Single
            Public Normal As Vector3
            Public Color As Integer
        End Structure
    End Class

    Public Class RenderStates
        Public CullMode As Cull
        Public Lighting As Boolean
        Public ZBufferEnable As Boolean
        Public Ambient As Color
    End Class

    Public Class Transforms
        Public World As Matrix
        Public View As Matrix
        Public Projection As Matrix
    End Class

    Public Class Light
        Public Type As LightType
        Public Diffuse As Color
        Public Direction As Vector3
        Public Enabled As Boolean

        Public Sub Update()
        End Sub
    End Class

    Public Class Device
        Public Event DeviceReset As EventHandler
        Public ReadOnly RenderState As New RenderStates()
        Public ReadOnly Transform As New Transforms()
        Public ReadOnly Lights() As Light = {New Light(), New Light(), New Light(), New Light(), New Light(), New Light(), New Light(), New Light()}
        Public VertexFormat As VertexFormats

        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As System.Windows.Forms.Control, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters As PresentParameters)
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub
    End Class

    Public Class VertexBuffer
        Public Event Created As EventHandler
        Private sommets As Array

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            ' The device, usage, format and pool arguments are ignored and the vertices live in a
            ' plain managed array; Direct3D instead allocates the buffer on the device in the
            ' given pool.
            sommets = Array.CreateInstance(typeVertexType, numVerts)
        End Sub

        Public Function Lock(ByVal offsetToLock As Integer, ByVal flags As LockFlags) As Array
            ' offsetToLock and flags are ignored and the stored array itself is returned, so
            ' writes into it count at once and Unlock has nothing to do; in Direct3D the locked
            ' array's contents go back into the buffer at Unlock.
            If sommets Is Nothing Then Throw New ObjectDisposedException("VertexBuffer")
            Return sommets
        End Function

        Public Sub Unlock()
        End Sub

        Public Sub Dispose()
            sommets = Nothing
        End Sub
    End Class

End Namespace
