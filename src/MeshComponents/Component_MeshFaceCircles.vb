' For every triangular face, computes a shape ratio and a circumscribed circle, and writes one
' entry per face into each of two output lists. The ratio is the distance from the vertex opposite
' the longest edge to the line through that edge, divided by the edge's length. Quads and invalid
' circles receive Nothing entries instead, so that both lists stay aligned with face indices.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
  Public Class Component_MeshFaceCircles
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Face Circles", "FaceC", _
               "Solve the circumscribed circles for all mesh faces", _
               "Mesh", "Analysis")
    End Sub
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceCircles_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D8CF1555-A0D5-43cb-8A10-46F8C014DB3A}")
      End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for normal and center point extraction", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddCircleParameter("Centers", "C", "Circum-circles for all mesh triangles (quads are skipped)", GH_ParamAccess.list)
      pManager.AddNumberParameter("Ratio", "R", "Ratio of triangles; altitude / longest edge. (quads are skipped)", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub

      Dim circles As New List(Of GH_Circle)
      Dim ratios As New List(Of GH_Number)

      For i As Integer = 0 To m.Faces.Count - 1
        Dim face As MeshFace = m.Faces(i)

        'we only work on triangles
        If (face.IsTriangle) Then
          Dim p1 As Point3d = m.Vertices.Point3dAt(face.A)
          Dim p2 As Point3d = m.Vertices.Point3dAt(face.B)
          Dim p3 As Point3d = m.Vertices.Point3dAt(face.C)

          'find the longest edge
          Dim l12 As Double = p1.DistanceTo(p2)
          Dim l23 As Double = p2.DistanceTo(p3)
          Dim l31 As Double = p3.DistanceTo(p1)

          Dim ratio As Double
          ' The comparisons are strict, so ties go to later branches. In an equilateral triangle
          ' all three lengths are equal and the Else branch runs, which gives the same ratio
          ' either way.
          If (l12 > l23 AndAlso l12 > l31) Then
            'l12 is maximum
            Dim crv As New Line(p1, p2)
            ' Passing False measures to the infinite line, which gives the true altitude. For
            ' example, with p1(0,0,0), p2(4,0,0) and p3(0,3,0), l23 = 5 is the longest edge, the
            ' altitude from p1 is 2.4, and the ratio is 0.48. An equilateral triangle gives about
            ' 0.866, and collinear points give 0.
            ratio = crv.DistanceTo(p3, False) / crv.Length
          ElseIf (l23 > l31) Then
            'l23 is maximum
            Dim crv As New Line(p2, p3)
            ratio = crv.DistanceTo(p1, False) / crv.Length
          Else
            'l31 is maximum
            Dim crv As New Line(p3, p1)
            ratio = crv.DistanceTo(p2, False) / crv.Length
          End If
          ratios.Add(New GH_Number(ratio))

          'solve for the circumscribed circle
          Dim circ As New Circle(p1, p2, p3)
          If (circ.IsValid) Then
            circles.Add(New GH_Circle(circ))
          Else
            ' A Nothing entry keeps the circle list one-for-one with the faces even when no circle
            ' exists.
            circles.Add(Nothing)
          End If
        Else
          'bad face
          circles.Add(Nothing)
          ' Ratios get a Nothing entry as well, so index i in either output always refers to face
          ' i.
          ratios.Add(Nothing)
        End If
      Next

      DA.SetDataList(0, circles)
      DA.SetDataList(1, ratios)
    End Sub
  End Class
End Namespace
