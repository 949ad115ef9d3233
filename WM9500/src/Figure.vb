' Builds the fixed geometry for a unit cube, a sphere and a textured two-sided board, packed into
' one shared vertex block and one shared index block. The constructor calls each private builder
' in turn, reusing one vertex list and one index array, and copies the results into FigureVertices
' and FigureIndices at increasing offsets. The start and count properties record where each shape
' lives in those blocks. FigureInstance is a separate fixed array of per-instance data, and
' InstanceCount tracks how much of it is in use.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D

Public Class Figure
    Private Const gnres As Integer = 6

    Public Enum Kind
        Cube
        Sphere
    End Enum

    ''' <summary>
    ''' With sequential layout and a ByValArray field, the 82 vertices marshal inline as one
    ''' fixed-size block; all three shapes together use 76 of them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
Public Class FigureVertices
        ' 頂点数
        Private Const Vertmax = 82
        ' 頂点データ
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=Vertmax)> ReadOnly aryVertices() As SimpleVertex = New SimpleVertex(Vertmax - 1) {}

        Public Sub New()

        End Sub

        ''' <summary>立体ごとの頂点をセット</summary>
        ''' <param name="Start"></param>
        ''' <param name="Vert"></param>
        Public Sub SetVertices(Start As Integer, Vert As List(Of Vector4F))
            ' Writes Vert into consecutive slots from Start on; the caller must keep Start plus
            ' the count within the 82 slots, or an index error is thrown.
            For i As Integer = 0 To Vert.Count - 1
                ' The normal is the position itself with W = 1, which points outward from the
                ' origin for the cube corners and the sphere points.
                aryVertices(Start + i) = New SimpleVertex() With {
                .vPosOrg = Vert(i),
                .vNormal = Vert(i)
                }
            Next
            ' Always the array capacity (82), not the number of slots filled so far.
            _Length = aryVertices.Length
        End Sub
        ''' <summary>板用の頂点をセット</summary>
        ''' <param name="Start"></param>
        ''' <param name="Vert"></param>
        ''' <param name="UV"></param>
        Public Sub SetVerticesUv(Start As Integer, Vert As List(Of Vector4F), UV As List(Of Vector2F))
            ' UV must hold at least as many entries as Vert.
            For i As Integer = 0 To Vert.Count - 1
                aryVertices(Start + i) = New SimpleVertex() With {
                .vPosOrg = Vert(i),
                .vNormal = New Vector4F(UV(i).X, UV(i).Y, 0, 0)
                }
            Next
            _Length = aryVertices.Length
        End Sub

        Private _Length As Integer = 0
        Public ReadOnly Property Length As Integer
            Get
                Return _Length
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds 532 indices inline for marshaling; cube, sphere and board use 36 + 360 + 12 = 408 of
    ''' them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
Public Class FigureIndices
        ' インデックス数
        Private Const Idxmax = 532
        ' インデックス・データ
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=Idxmax)>
        ReadOnly AryIndices() As UInteger = New UInteger(Idxmax - 1) {}

        Public Sub New()
        End Sub

        ''' <summary>インデックスをセット　直書きのだから引数が省略されている</summary>
        ''' <param name="Start"></param>
        ''' <param name="Idx"></param>
        Public Sub SetIndices(Start As Integer, Idx As UInteger())
            For i As Integer = 0 To Idx.Length - 1
                AryIndices(Start + i) = Idx(i)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A fixed block of one million instance records; Length reports this capacity, while
    ''' InstanceCount counts the records in use.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
Public Class FigureInstance
        Public Const Imax As Integer = 1000000
        ' インデックス・データ
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=Imax)>
        Public AryInstances() As SimpleInstance = New SimpleInstance(Imax - 1) {}

        Public ReadOnly Property Length As Integer
            Get
                Return AryInstances.Length
            End Get
        End Property
    End Class


    Public Vertices As New FigureVertices
    Public Indices As New FigureIndices

    Public Property VertCubeStart As Integer = 0
    Public Property VertCubeCount As UInteger = 0
    Public Property IndexCubeStart As UInteger = 0
    Public Property IndexCubeCount As UInteger = 0
    Public Property VertSphereStart As Integer = 0
    Public Property VertSphereCount As UInteger = 0
    Public Property IndexSphereStart As UInteger = 0
    Public Property IndexSphereCount As UInteger = 0
    Public Property VertBoardStart As Integer = 0
    Public Property VertBoardCount As UInteger = 0
    Public Property IndexBoardStart As UInteger = 0
    Public Property IndexBoardCount As UInteger = 0

    'インスタンス数管理変数
    Public Instance As New FigureInstance

    ''' <summary>立体の数　インスタンスが使われた分の数</summary>
    Public Property InstanceCount As UInteger = 0

    ''' <summary>
    ''' The order matters: each start offset is read from the previous shape's list or array before
    ''' the next builder replaces its contents.
    ''' </summary>
    Public Sub New()
        Try
            'インデックス　配置と法線　++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ListVerts As New List(Of Vector4F)
            Dim Idx As UInteger() = {}
            VertCubeStart = 0
            IndexCubeStart = 0
            MakeCube(ListVerts, Idx) : Vertices.SetVertices(VertCubeStart, ListVerts) : Indices.SetIndices(CInt(IndexCubeStart), Idx)
            VertCubeCount = CUInt(ListVerts.Count)
            IndexCubeCount = CUInt(Idx.Length)

            ' ListVerts still holds the cube's 8 vertices and Idx its 36 indices, so the sphere
            ' starts at vertex 8 and index 36.
            VertSphereStart = ListVerts.Count
            IndexSphereStart = CType(Idx.Length, UInteger)
            MakeSphere(ListVerts, Idx) : Vertices.SetVertices(VertSphereStart, ListVerts) : Indices.SetIndices(CInt(IndexSphereStart), Idx)
            VertSphereCount = CUInt(ListVerts.Count)
            IndexSphereCount = CUInt(Idx.Length)

            Dim ListVertsUv As New List(Of Vector2F)
            ' 8 + 62 = 70 for the board's first vertex, and 36 + 360 = 396 for its first index.
            VertBoardStart = VertSphereStart + ListVerts.Count
            IndexBoardStart = CType(IndexSphereStart + IndexSphereCount, UInteger)
            MakeBoard(ListVerts, Idx, ListVertsUv) : Vertices.SetVerticesUv(VertBoardStart, ListVerts, ListVertsUv) : Indices.SetIndices(CInt(IndexBoardStart), Idx)
            VertBoardCount = CUInt(ListVerts.Count)
            IndexBoardCount = CUInt(Idx.Length)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>立方体の初期頂点インデックス計算</summary>
    ''' <param name="Vert"></param>
    ''' <param name="Idx"></param>
    Private Sub MakeCube(ByRef Vert As List(Of Vector4F), ByRef Idx As UInteger())
        Dim L As Single = 0.5
        Dim W As Single = 1.0
        Vert.Clear()

        Vert.Add(New Vector4F(-L, +L, -L, W))
        Vert.Add(New Vector4F(+L, +L, -L, W))
        Vert.Add(New Vector4F(+L, +L, +L, W))
        Vert.Add(New Vector4F(-L, +L, +L, W))

        Vert.Add(New Vector4F(-L, -L, -L, W))
        Vert.Add(New Vector4F(+L, -L, -L, W))
        Vert.Add(New Vector4F(+L, -L, +L, W))
        Vert.Add(New Vector4F(-L, -L, +L, W))

        ' Vertices 0–3 form the top face (y = +0.5) and 4–7 the bottom face; each face gets two
        ' triangles, giving 12 triangles and 36 indices.
        Idx = {3, 1, 0,
           2, 1, 3,
           0, 5, 4,
           1, 5, 0,
           3, 4, 7,
           0, 4, 3,
           1, 6, 5,
           2, 6, 1,
           2, 7, 6,
           3, 7, 2,
           6, 4, 5,
           7, 4, 6}
    End Sub

    ''' <summary>球体の初期頂点インデックス計算</summary>
    ''' <param name="Vert"></param>
    ''' <param name="Idx"></param>
    Private Sub MakeSphere(ByRef Vert As List(Of Vector4F), ByRef Idx As UInteger())
        Dim l As Double = 0.5
        Dim W As Single = 1.0

        ' The step is 30 degrees, so ns = 12 points per ring.
        Dim u As Double = CDbl(Math.PI / 6)
        Dim ns As Integer = CInt(2 * Math.PI / u)
        Vert.Clear()

        ' Five rings at polar angles of 30° to 150°; since y = -l·cos(fi), ring j = 1 sits at y ≈
        ' -0.433 (bottom) and ring 5 at y ≈ +0.433. Ring j starts at vertex (j - 1)·ns. For
        ' example, j = 1, i = 0 gives (0.25, -0.433, 0).
        For j As Integer = 1 To 5
            For i As Integer = 0 To ns - 1
                Dim theta As Double = i * u
                Dim fi As Double = j * u
                Vert.Add(New Vector4F(CSng(l * Math.Sin(fi) * Math.Cos(theta)), CSng(-l * Math.Cos(fi)), CSng(-l * Math.Sin(fi) * Math.Sin(theta)), W))
            Next
        Next

        ' The poles come after the 60 ring vertices: 60 is the bottom pole and 61 the top pole.
        ' The indices below are relative to the sphere's own first vertex.
        Vert.Add(New Vector4F(0, CSng(-l), 0, W))
        Vert.Add(New Vector4F(0, CSng(l), 0, W))

        Dim Va As New List(Of UInteger)
        Va.Clear()

        For j As Integer = 0 To 4
            For i As Integer = 0 To ns - 1
                Dim nextj As Integer = j + 1
                ' Wraps the seam, so i = 11 pairs with i = 0.
                Dim nexti As Integer = (i + 1) Mod ns
                ' Only true for j = 0 to 3, because j = 4 would reach row 5 at index 60 or above;
                ' this gives 48 quads, which is 288 indices.
                If nextj * ns + i < Vert.Count - 2 Then
                    Va.Add(CType(j * ns + i, UInteger))
                    Va.Add(CType(j * ns + nexti, UInteger))
                    Va.Add(CType(nextj * ns + i, UInteger))
                    Va.Add(CType(nextj * ns + i, UInteger))
                    Va.Add(CType(j * ns + nexti, UInteger))
                    Va.Add(CType(nextj * ns + nexti, UInteger))
                End If
            Next
        Next

        ' Adds the two caps. The last ring (base 4·ns = 48) fans to the top pole, and the first
        ' ring fans to the bottom pole with reversed order so the winding matches; this adds 72
        ' indices.
        For i As Integer = 0 To ns - 1
            Dim nexti As Integer = (i + 1) Mod ns
            Va.Add(CType(4 * ns + i, UInteger))
            Va.Add(CType(4 * ns + nexti, UInteger))
            Va.Add(CType(Vert.Count - 1, UInteger))
            Va.Add(CType(nexti, UInteger))
            Va.Add(CType(i, UInteger))
            Va.Add(CType(Vert.Count - 2, UInteger))
        Next

        Idx = Va.ToArray
    End Sub

    ''' <summary>32 text表示で用いる板型の頂点データ作成</summary>
    ''' <param name="Vert"></param>
    ''' <param name="Idx"></param>
    ''' <param name="UV"></param>
    Private Sub MakeBoard(ByRef Vert As List(Of Vector4F), ByRef Idx As UInteger(), ByRef UV As List(Of Vector2F))
        Dim x1 As Single = -0.5
        Dim x2 As Single = +0.5
        Dim y1 As Single = -0.5
        Dim y2 As Single = +0.5
        Dim z As Single = 0.0
        Dim w As Single = 1.0

        Vert.Clear()

        Dim ary() As UInteger = {}

        Vert.Add(New Vector4F(x1, y2, z, w))
        Vert.Add(New Vector4F(x2, y2, z, w))
        Vert.Add(New Vector4F(x1, y1, z, w))
        Vert.Add(New Vector4F(x2, y1, z, w))

        ' The second pair of vertices sits slightly behind the front quad so that the back sheet
        ' does not share the front's depth.
        z = -0.001
        Vert.Add(New Vector4F(x1, y2, z, w))
        Vert.Add(New Vector4F(x1, y1, z, w))

        ' Triangles 0-1-2 and 1-3-2 form the front square. Triangles 1-4-3 and 3-4-5 span the same
        ' square just behind it with the opposite winding, so the two sheets face opposite ways.
        Idx = {0, 1, 2, 1, 3, 2, 1, 4, 3, 3, 4, 5}

        ' The front shows the left half of the texture (u from 0 to 0.5), and the back shows the
        ' right half (u from 0.5 to 1), reached through vertices 4 and 5. UV is not cleared, so
        ' the caller must pass an empty list.
        UV.Add(New Vector2F(0, 0))
        UV.Add(New Vector2F(0.5, 0))
        UV.Add(New Vector2F(0, 1))
        UV.Add(New Vector2F(0.5, 1))
        UV.Add(New Vector2F(1, 0))
        UV.Add(New Vector2F(1, 1))
    End Sub

End Class
