' Subtracts one set of meshes from another with a single mesh boolean call. SolveInstance reads
' both lists, rejects empty ones, strips null entries, and hands the remaining meshes to the
' boolean difference. A failed result raises an error and clears the output instead of passing the
' inputs through.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshBooleanDifference
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Difference", "MDif", "Perform a solid difference on two sets of meshes", "Intersect", "Shape")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshBooleanDifference_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4F3147F4-9FCD-4a7e-BE0E-B1841CAA5F97}")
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
            pManager.AddMeshParameter("Result", "R", "Difference result of A-B", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim ma As New List(Of Mesh)
            Dim mb As New List(Of Mesh)
            DA.GetDataList(0, ma)
            DA.GetDataList(1, mb)
            ' Stops early with no output when either list arrives empty, before any cleanup is
            ' attempted.
            If ma.Count = 0 Then Return
            If mb.Count = 0 Then Return

            ' Walks backwards so each RemoveAt shifts only entries already checked. Iterating
            ' forwards, two adjacent nulls would leave the second one behind.
            For i As Integer = ma.Count - 1 To 0 Step -1
                If ma(i) Is Nothing Then ma.RemoveAt(i)
            Next
            For i As Integer = mb.Count - 1 To 0 Step -1
                If mb(i) Is Nothing Then mb.RemoveAt(i)
            Next

            ' Checked again because a list made only of nulls becomes empty only after stripping.
            If (ma.Count = 0) Then Return
            If (mb.Count = 0) Then Return

            ' The whole B set is subtracted from the A set in one call, so the result may hold any
            ' number of pieces.
            Dim rc As Mesh() = Mesh.CreateBooleanDifference(ma, mb)
            If rc Is Nothing OrElse rc.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Mesh Difference failed")
                DA.SetDataList(0, Nothing)
            Else
                DA.SetDataList(0, rc)
            End If
        End Sub
    End Class
End Namespace
