' Smooths the vertex colours of a mesh by repeatedly replacing each colour with the average of
' itself and its edge-connected neighbours. SolveInstance first builds a neighbour table per
' vertex with TopologyFaces. TopologyFaces feeds every face edge through InsertEdge, which fills
' growable adjacency arrays without duplicates. SolveInstance then runs the requested number of
' averaging passes over a colour list and writes the result into a duplicate of the input. Meshes
' without vertex colours, or with a non-positive iteration count, are passed through unchanged.
Imports Grasshopper.Kernel
Imports Grasshopper.GUI

Imports Rhino.Geometry

Imports System.Drawing

Namespace MeshComponents
Public Class Component_MeshBlur
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Blur Mesh", "MBlur", "Blur the colours on a mesh",
               "Mesh", "Util")
  End Sub

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      Return My.Resources.BlurMesh_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{48A9FA10-8D3C-4767-ACA6-81232271F6E0}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to blur", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Iterations", "I", "Number of consecutive blurring iterations", GH_ParamAccess.item, 1)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh with blurred vertex colours", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    If Not access.GetData(0, mesh) Then
      Return
    Else
      ' A mesh without colours is passed through with a warning rather than blocked, so downstream
      ' components still get geometry.
      If mesh.VertexColors.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Mesh does not have vertex colours")
        access.SetData(0, mesh)
        Return
      End If
    End If

    Dim iterations As Integer = 0
    If Not access.GetData(1, iterations) Then
      Return
    End If
    If iterations <= 0 Then
      access.SetData(0, mesh)
      Return
    End If

    ' topology(i) lists the indices of the vertices that share an edge with vertex i.
    Dim topology As Integer()() = TopologyFaces(mesh)
    Dim currColours As New List(Of Drawing.Color)
    For i As Integer = 0 To mesh.VertexColors.Count - 1
      currColours.Add(mesh.VertexColors(i))
    Next

    For k As Integer = 0 To iterations - 1
      ' Each pass reads only from currColours and writes to a fresh list. A vertex updated earlier
      ' in a pass therefore does not influence its neighbours until the next pass.
      Dim nextColours As New List(Of Drawing.Color)
      For i As Integer = 0 To topology.Count - 1
        Dim r As Integer = currColours(i).R
        Dim g As Integer = currColours(i).G
        Dim b As Integer = currColours(i).B
        Dim a As Integer = currColours(i).A

        For j As Integer = 0 To topology(i).Length - 1
          r += currColours(topology(i)(j)).R
          g += currColours(topology(i)(j)).G
          b += currColours(topology(i)(j)).B
          a += currColours(topology(i)(j)).A
        Next

        ' The vertex itself counts as one sample, hence the +1. Example: a vertex with red 200 and
        ' three neighbours with red 100, 100 and 0 sums to 400, and 400 × 1/4 gives 100.
        Dim scale As Double = 1.0 / (topology(i).Count + 1)
        r = CInt(r * scale)
        g = CInt(g * scale)
        b = CInt(b * scale)
        a = CInt(a * scale)
        GH_GraphicsUtil.LimitInteger(r)
        GH_GraphicsUtil.LimitInteger(g)
        GH_GraphicsUtil.LimitInteger(b)
        GH_GraphicsUtil.LimitInteger(a)
        nextColours.Add(System.Drawing.Color.FromArgb(a, r, g, b))
      Next
      currColours = nextColours
    Next

    ' Writing into a duplicate leaves the incoming mesh's colours untouched.
    mesh = mesh.DuplicateMesh()
    For i As Integer = 0 To mesh.VertexColors.Count - 1
      mesh.VertexColors(i) = currColours(i)
    Next
    access.SetData(0, mesh)
  End Sub

  ''' <summary>
  ''' Each vertex's array starts with room for four neighbours and is trimmed to its used length at
  ''' the end. That trimming makes Length equal the neighbour count, which the blur loop relies on.
  ''' </summary>
  Private Function TopologyFaces(mesh As Mesh) As Integer()()
    Dim vc As Integer = mesh.Vertices.Count
    Dim fc As Integer = mesh.Faces.Count

    Dim top(vc - 1)() As Integer
    Dim cap(vc - 1) As Integer
    Dim cnt(vc - 1) As Integer
    For i As Integer = 0 To vc - 1
      top(i) = New Integer(3) {}
      cap(i) = 4
      cnt(i) = 0
    Next

    For i As Integer = 0 To fc - 1
      Dim mf As MeshFace = mesh.Faces(i)
      InsertEdge(mf.A, mf.B, top, cnt, cap)
      InsertEdge(mf.B, mf.C, top, cnt, cap)
      ' Triangles contribute three edges and quads four; the last edge closes back to A.
      If mf.IsTriangle Then
        InsertEdge(mf.C, mf.A, top, cnt, cap)
      Else
        InsertEdge(mf.C, mf.D, top, cnt, cap)
        InsertEdge(mf.D, mf.A, top, cnt, cap)
      End If
    Next
    For i As Integer = 0 To vc - 1
      If cnt(i) < cap(i) Then
        Array.Resize(top(i), cnt(i))
      End If
    Next
    Return top
  End Function

  ''' <summary>
  ''' Records an undirected edge in both vertices' lists and doubles an array's size when it is
  ''' full. count holds the number of entries used and capacity the allocated length.
  ''' </summary>
  Private Sub InsertEdge(v0 As Integer, v1 As Integer, topology()() As Integer, count As Integer(), capacity As Integer())
    ' Ordering the pair means duplicates are always checked in the smaller index's list. Every
    ' insertion adds to both lists, so that single scan is enough to reject an edge shared by two
    ' faces.
    If v0 > v1 Then
      Dim swap As Integer = v0
      v0 = v1
      v1 = swap
    End If

    Dim l0 As Integer() = topology(v0)
    Dim l1 As Integer() = topology(v1)
    For i As Integer = 0 To count(v0) - 1
      If l0(i) = v1 Then
        Return
      End If
    Next
    If count(v0) >= capacity(v0) Then
      capacity(v0) *= 2
      ' Array.Resize replaces the array, so the new reference must be stored back into topology.
      ' Otherwise later inserts would write into the discarded array.
      Array.Resize(l0, capacity(v0))
      topology(v0) = l0
    End If
    If count(v1) >= capacity(v1) Then
      capacity(v1) *= 2
      Array.Resize(l1, capacity(v1))
      topology(v1) = l1
    End If
    l0(count(v0)) = v1
    l1(count(v1)) = v0
    count(v0) += 1
    count(v1) += 1
  End Sub
#End Region
End Class
End Namespace
