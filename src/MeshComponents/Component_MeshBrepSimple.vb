' Converts a Brep whose faces each have one triangular or quadrilateral boundary into a mesh with
' exactly one mesh face per Brep face, instead of a fine approximation. MeshBrep walks the faces,
' asks CurveCorners for the corner points of each single loop, and adds three or four fresh
' vertices and one face for each. CurveCorners finds tangent breaks along the loop, scores each
' with Kink and keeps the four sharpest. Vertices are not shared between faces, so neighbouring
' faces stay unwelded.
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry
Imports System
Imports System.Collections.Generic

Namespace MeshComponents
  Public Class Component_MeshBrepSimple
    Inherits GH_Component

#Region " Constructor "
    Public Sub New()
      MyBase.New("Simple Mesh", "SMesh", "Create a mesh that represents a Brep as simply as possible", "Mesh", "Util")
    End Sub
#End Region

#Region " Ovverides "
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SimpleMesh_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.obscure Or GH_Exposure.primary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C3F9CEA5-6FD4-4db5-959B-08CD08ED9FE1}")
      End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Brep to mesh, only breps with triangle or quad faces are supported.", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim brep As Brep = Nothing
      If Not DA.GetData(0, brep) Then Return

      Dim errorMessage As String = Nothing
      ' Any message from MeshBrep is shown as an error, but the result, possibly Nothing, is still
      ' assigned to the output.
      Dim mesh As Mesh = MeshBrep(brep, errorMessage)
      If Not String.IsNullOrEmpty(errorMessage) Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, errorMessage)
      DA.SetData(0, mesh)
    End Sub
#End Region

#Region " Public Utilities "
    ''' <summary>
    ''' Returns Nothing when a face has no loops or fewer than three corners; a multi-loop face or a
    ''' corner count other than 3 or 4 only sets errorMessage and skips that face, so the returned
    ''' mesh lacks it and the message names the last such face.
    ''' </summary>
    Public Shared Function MeshBrep(ByVal brep As Brep, ByRef errorMessage As String) As Mesh
      Dim bMesh As New Mesh
      For i = 0 To brep.Faces.Count - 1
        Dim face As BrepFace = brep.Faces(i)
        Select Case face.Loops.Count
          Case 0 ' no loops in face
            errorMessage = String.Format("Face[{0}] in the brep has no loops and cannot be meshed.", i)
            Return Nothing
          Case 1 ' simple face
            Dim corners As List(Of Point3d) = CurveCorners(face.Loops(0).To3dCurve)
            If corners Is Nothing Then
              errorMessage = String.Format("Face[{0}] in the brep cannot be represented by a triangle or a quad.", i)
              Return Nothing
            End If
            ' ivc is the index the first new vertex will get, so the face points at the vertices
            ' just added; after two triangles ivc is 6 and a following quad uses 6, 7, 8, 9.
            Dim ivc As Integer = bMesh.Vertices.Count
            Select Case corners.Count
              Case 3
                bMesh.Vertices.Add(corners(0))
                bMesh.Vertices.Add(corners(1))
                bMesh.Vertices.Add(corners(2))
                bMesh.Faces.AddFace(ivc, ivc + 1, ivc + 2)
              Case 4
                bMesh.Vertices.Add(corners(0))
                bMesh.Vertices.Add(corners(1))
                bMesh.Vertices.Add(corners(2))
                bMesh.Vertices.Add(corners(3))
                bMesh.Faces.AddFace(ivc, ivc + 1, ivc + 2, ivc + 3)
              Case Else
                errorMessage = String.Format("Face[{0}] in the brep did not resolve to 3 or 4 loop kinks.", i)
            End Select
          Case Else ' complex face
            errorMessage = String.Format("Face[{0}] in the brep has more than one loop, it cannot be meshed.", i)
        End Select
      Next
      bMesh.Normals.ComputeNormals()
      Return bMesh
    End Function
#End Region

#Region " Private Utilities "
    ''' <summary>
    ''' One candidate corner of a loop curve: its parameter, its location and the turning angle
    ''' between the incoming and outgoing tangents.
    ''' </summary>
    Private Structure Kink
      Public Angle As Double
      Public Param As Double
      Public Point As Point3d
      Public Sub New(ByVal curve As Curve, ByVal t As Double)
        Param = t
        Point = curve.PointAt(t)
        Dim domain As Interval = curve.Domain
        Dim D0, D1 As Vector3d
        ' At either end of the domain the seam is scored by comparing the tangent leaving the
        ' start with the tangent arriving at the end; elsewhere the two one-sided tangents at t
        ' are compared.
        If (t = domain.T0 OrElse t = domain.T1) Then
          D0 = curve.DerivativeAt(curve.Domain.T0, 1, CurveEvaluationSide.Above)(1)
          D1 = curve.DerivativeAt(curve.Domain.T1, 1, CurveEvaluationSide.Below)(1)
        Else
          D0 = curve.DerivativeAt(t, 1, CurveEvaluationSide.Below)(1)
          D1 = curve.DerivativeAt(t, 1, CurveEvaluationSide.Above)(1)
        End If
        D0.Unitize()
        D1.Unitize()
        Dim K0 As Point3d = Point + D0
        Dim K1 As Point3d = Point + D1
        Dim L As Double = K0.DistanceTo(K1)
        ' The tips of two unit vectors are 2·sin(θ/2) apart, so θ = 2·asin(L/2); perpendicular
        ' tangents give L = √2 and θ = π/2, while a smooth point gives 0.
        Angle = 2.0 * Math.Asin(L * 0.5)
      End Sub
    End Structure
    Private Shared Function CurveCorners(ByVal curve As Curve) As List(Of Point3d)
      Dim kinks As New List(Of Kink)
      Dim last_t As Double = curve.Domain.T0
      Dim t1 As Double = curve.Domain.T1
      kinks.Add(New Kink(curve, last_t))
      ' The start is always a kink; each later G1 break is added, and the walk stops once a break
      ' lies at the domain end, which the start kink already covers.
      While curve.GetNextDiscontinuity(Continuity.G1_locus_continuous, last_t, t1, last_t)
        Dim epsilon As Double = Math.Abs(t1 - last_t)
        If epsilon < 1.0E-32 Then Exit While
        kinks.Add(New Kink(curve, last_t))
      End While
      If kinks.Count < 3 Then Return Nothing
      ' With more than four candidates, the four largest angles are kept and then resorted by
      ' parameter so the corners follow the loop order; angles 90°, 90°, 3°, 90°, 90° drop the 3°
      ' point.
      If kinks.Count > 4 Then
        kinks.Sort(New Comparison(Of Kink)(AddressOf CompareKinkAngle))
        kinks.RemoveRange(4, kinks.Count - 4)
        kinks.Sort(New Comparison(Of Kink)(AddressOf CompareKinkParameter))
      End If
      Dim corners As New List(Of Point3d)(4)
      For Each kink As Kink In kinks : corners.Add(kink.Point) : Next
      Return corners
    End Function
    Private Shared Function CompareKinkAngle(ByVal A As Kink, ByVal B As Kink) As Integer
      ' Negated so the sort puts the largest angle first.
      Return -A.Angle.CompareTo(B.Angle)
    End Function
    Private Shared Function CompareKinkParameter(ByVal A As Kink, ByVal B As Kink) As Integer
      Return A.Param.CompareTo(B.Param)
    End Function
#End Region

  End Class
End Namespace
