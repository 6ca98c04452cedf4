' Combines a list of meshes into one mesh by appending them in list order, with no boolean or
' welding step. Null entries are dropped first, and no output is set when nothing with vertices
' remains.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry
Imports System.Linq

Namespace MeshComponents
    Public Class Component_MeshJoin
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Join", "MJoin", "Join a set of meshes into a single mesh", "Mesh", "Util")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshJoin_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4BC9DBBF-FEC8-4348-A3AF-E33E7EDC8E7B}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Meshes", "M", "Meshes to join", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh join result", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim mshs As New List(Of Mesh)
            ' No connected data, or a failed read, leaves the output empty.
            If Not DA.GetDataList(0, mshs) Then Return

            ' Nulls are dropped so that only real meshes reach Append.
            mshs.RemoveAll(Function(mesh) mesh Is Nothing)

            Dim rhobj As New Mesh()

            If mshs.Count > 0 Then
                ' Append adds each mesh's vertices and faces to rhobj in list order. Nothing here
                ' merges edges where input meshes touch, so those vertices stay separate.
                rhobj.Append(mshs)
            End If

            ' Catches both an all-null list and a list of meshes without vertices; for example,
            ' two empty meshes join into a mesh with 0 vertices, which is not output.
            If rhobj.Vertices.Count = 0 Then Return
            DA.SetData(0, rhobj)
        End Sub
    End Class
End Namespace
