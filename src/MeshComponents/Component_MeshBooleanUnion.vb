' Merges a list of meshes into their solid union through one mesh boolean call. SolveInstance
' drops empty input and null entries. When the boolean fails, it passes the cleaned input list
' through unchanged with a warning, so downstream components still receive geometry.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshBooleanUnion
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Union", "MUnion", "Perform a solid union on a set of meshes", "Intersect", "Shape")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshBooleanUnion_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{88060A82-0BF7-46bb-9AF8-BDC860CF7E1D}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Meshes", "M", "Meshes to union", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Result", "R", "Mesh solid union result", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim lst As New List(Of Mesh)
            DA.GetDataList(0, lst)
            ' An empty list yields no output at all, which differs from the failure case below.
            If lst.Count = 0 Then Return

            ' Iterating from the end keeps indices valid while null entries are removed.
            For i As Integer = lst.Count - 1 To 0 Step -1
                If lst(i) Is Nothing Then lst.RemoveAt(i)
            Next

            If lst.Count = 0 Then Return

            Dim rh As Mesh() = Mesh.CreateBooleanUnion(lst)
            ' On failure the non-null input meshes are emitted as they came in, so once this point
            ' is reached the output is never empty. Only the warning tells a failed union apart
            ' from a successful one.
            If rh Is Nothing OrElse rh.Length = 0 Then
                DA.SetDataList(0, lst)
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Mesh Union failed")
            Else
                DA.SetDataList(0, rh)
            End If
        End Sub
    End Class
End Namespace
