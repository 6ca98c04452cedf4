' Computes the solid intersection of two mesh sets, keeping what the A and B sets share.
' SolveInstance strips null entries from both lists, stops when either list ends up empty, and
' passes what remains to one mesh boolean call. Unlike the difference component, it has no
' emptiness check before stripping, and it reports failure only as a warning.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshBooleanIntersection
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Intersection", "MInt", "Perform a solid intersection on a set of meshes", "Intersect", "Shape")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshBooleanIntersection_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{95AEF4F6-66FC-477e-B8F8-32395A837831}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Meshes A", "A", "First mesh set", GH_ParamAccess.list)
            pManager.AddMeshParameter("Meshes B", "B", "Second mesh set", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Result", "R", "Intersection result of A&B", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim ma As New List(Of Mesh)
            Dim mb As New List(Of Mesh)
            DA.GetDataList(0, ma)
            DA.GetDataList(1, mb)
            ' Backward iteration keeps RemoveAt from skipping the entry that slides into the
            ' removed slot.
            For i As Integer = ma.Count - 1 To 0 Step -1
                If ma(i) Is Nothing Then ma.RemoveAt(i)
            Next
            For i As Integer = mb.Count - 1 To 0 Step -1
                If mb(i) Is Nothing Then mb.RemoveAt(i)
            Next

            ' An empty set after stripping, including a list that held only nulls, ends the
            ' solution with the output unset.
            If (ma.Count = 0) Then Return
            If (mb.Count = 0) Then Return

            Dim rc As Mesh() = Mesh.CreateBooleanIntersection(ma, mb)
            ' A null array and an empty array are both treated as failure. The output is then
            ' explicitly set to nothing, and the warning does not stop downstream components from
            ' solving.
            If rc Is Nothing OrElse rc.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Mesh Intersection failed")
                DA.SetDataList(0, Nothing)
            Else
                DA.SetDataList(0, rc)
            End If
        End Sub
    End Class
End Namespace
