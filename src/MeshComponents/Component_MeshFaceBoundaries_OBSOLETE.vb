' Outlines every mesh face as a closed triangle or quad polyline, without any ngon handling. Faces
' that belong to ngons each get their own outline, so the output count always equals the face
' count and the output order matches face order.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace MeshComponents
  ''' <summary>
  ''' Shares its name and nickname with the ngon-aware version but keeps its own Guid.
  ''' </summary>
  Public Class Component_MeshFaceBoundaries_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Face Boundaries", "FaceB", _
               "Convert all mesh faces to polylines", _
               "Mesh", "Analysis")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceBoundaries_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden exposure keeps the component off the toolbar, while saved definitions can still
        ' load it through its Guid.
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{08D45F16-C708-4ede-8FD3-B70A0A7ABD8F}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for face boundary extraction", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddCurveParameter("Boundaries", "B", "Boundary polylines for each mesh face", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub

      Dim lines As New List(Of GH_Curve)
      For i As Integer = 0 To m.Faces.Count - 1
        Dim face As MeshFace = m.Faces(i)
        Dim p1 As Point3d = m.Vertices.Point3dAt(face.A)
        Dim p2 As Point3d = m.Vertices.Point3dAt(face.B)
        Dim p3 As Point3d = m.Vertices.Point3dAt(face.C)
        Dim p4 As Point3d = m.Vertices.Point3dAt(face.D)

        ' Three corners, an optional fourth, and a closing point that repeats the first, which
        ' together fit the capacity of 5.
        Dim p As New Polyline(5) From { _
                                       p1, _
                                       p2, _
                                       p3}
        If face.IsQuad Then
          p.Add(p4)
        End If
        p.Add(p1)
        lines.Add(New GH_Curve(New PolylineCurve(p)))
      Next
      DA.SetDataList(0, lines)
    End Sub
  End Class
End Namespace
