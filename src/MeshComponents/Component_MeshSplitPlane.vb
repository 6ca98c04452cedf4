' Cuts a mesh with an infinite plane and sorts the resulting pieces into those above it and those
' below it. SolveInstance splits the mesh, then asks IsAbove to classify each piece by the signed
' distances of its vertices from the plane, measured along the plane normal. Vertices closer than
' the document tolerance only vote, because a single vertex further out decides the side.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshSplitPlane
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Split Plane", "MSplit", "Split a mesh with an infinite plane.", "Mesh", "Util")
        End Sub

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.MeshPlaneSplit_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{330EB9C9-0098-4375-9078-E00A419D49FB}")
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh to split", GH_ParamAccess.item)
            pManager.AddPlaneParameter("Plane", "P", "Splitting plane", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddMeshParameter("Above", "A", "Pieces above the plane.", GH_ParamAccess.list)
            pManager.AddMeshParameter("Below", "B", "Pieces below the plane.", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim mesh As Rhino.Geometry.Mesh = Nothing
            Dim plane As Rhino.Geometry.Plane = Rhino.Geometry.Plane.Unset
            DA.GetData(0, mesh)
            DA.GetData(1, plane)
            ' An invalid plane or a null mesh ends the solution with both outputs unset.
            If Not plane.IsValid Then Return
            If mesh Is Nothing Then Return

            Dim rhsplit As Rhino.Geometry.Mesh() = mesh.Split(plane)
            ' A null or empty split result leaves both outputs unset rather than sending the whole
            ' mesh to one side.
            If rhsplit Is Nothing OrElse rhsplit.Length = 0 Then Return

            Dim rgnAbove As New List(Of Rhino.Geometry.Mesh)
            Dim rgnBelow As New List(Of Rhino.Geometry.Mesh)

            For index As Integer = 0 To rhsplit.Length - 1
                If IsAbove(rhsplit(index), plane) Then
                    rgnAbove.Add(rhsplit(index))
                Else
                    rgnBelow.Add(rhsplit(index))
                End If
            Next

            DA.SetDataList(0, rgnAbove)
            DA.SetDataList(1, rgnBelow)
        End Sub

        ''' <summary>
        ''' Returns as soon as any vertex lies at least the tolerance away: True on the positive
        ''' side, False on the negative side. Example with tolerance 0.001: distances 0.0, 0.0004
        ''' and -0.0002 reach the end with one vote each way, and the tie goes to above.
        ''' </summary>
        Private Function IsAbove(ByVal mesh As Rhino.Geometry.Mesh, ByVal plane As Rhino.Geometry.Plane) As Boolean
            Dim cntAbove As Integer = 0
            Dim cntBelow As Integer = 0
            Dim tolerance As Double = GH_Component.DocumentTolerance()
            For index As Integer = 0 To mesh.Vertices.Count - 1
                Dim vtx As Rhino.Geometry.Point3d = mesh.Vertices.Point3dAt(index)
                Dim dist As Double = plane.DistanceTo(vtx)
                ' A near-plane vertex at a distance of exactly zero counts for neither side.
                If Math.Abs(dist) < tolerance Then
                    If dist < 0.0 Then
                        cntBelow += 1
                    ElseIf dist > 0.0 Then
                        cntAbove += 1
                    End If
                Else
                    Return (dist > 0.0)
                End If
            Next

            ' Reached only when every vertex is within tolerance. Ties, including a piece with no
            ' votes or no vertices, count as above.
            Return (cntAbove >= cntBelow)
        End Function
    End Class
End Namespace
