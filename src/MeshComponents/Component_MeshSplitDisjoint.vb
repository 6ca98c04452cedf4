' Breaks one mesh into its separate connected pieces with a single library call and outputs them
' as a list. A failed read or a null mesh ends the solution with nothing set, and a null or empty
' split result sets an empty output.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshSplitDisjoint
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Disjoint Mesh", "Disjoint", "Split a mesh into disjoint pieces.", "Mesh", "Util")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshSplitDisjoint_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4DCE5963-DC1A-4710-8991-9437EA23888D}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh to split", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Meshes", "M", "Disjoint pieces", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim mesh As Mesh = Nothing
            ' A failed read and a null mesh are handled alike: the solution ends with nothing set.
            If Not DA.GetData(0, mesh) Then Return
            If mesh Is Nothing Then Return

            ' The pieces come back as separate meshes, one per connected part, and the input mesh
            ' is not altered here.
            Dim rhobj As Mesh() = mesh.SplitDisjointPieces()
            ' Setting Nothing as the list leaves the output holding no data, so downstream
            ' components receive no pieces.
            If rhobj Is Nothing OrElse rhobj.Length = 0 Then
                DA.SetDataList(0, Nothing)
                Return
            End If

            DA.SetDataList(0, rhobj)
        End Sub
    End Class
End Namespace
