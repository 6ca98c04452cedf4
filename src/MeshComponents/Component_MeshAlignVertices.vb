' Snaps mesh vertices that lie within a tolerance of one another onto shared positions, and
' reports how many vertices were aligned. Grasshopper calls the two register methods once to build
' the mesh and tolerance inputs. It then calls SolveInstance for each input item, and the work is
' done on a copy so the upstream mesh stays unchanged.
Option Strict On

Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshAlignVertices
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Align Vertices", "AlignVert", "Align nearby vertices in a mesh", "Mesh", "Util")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
            Get
                Return My.Resources.MeshAlignVertices_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Identifies the component in saved documents, so it must not change once files
                ' reference it.
                Return New Guid("{DB661DD7-63A4-44C6-91F2-6FAAB2471383}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh to align", GH_ParamAccess.item)
            pManager.AddNumberParameter("Tolerance", "T", "Alignment tolerance", GH_ParamAccess.item, 0.01)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Result", "R", "Aligned mesh", GH_ParamAccess.item)
            pManager.AddIntegerParameter("Count", "N", "Number of aligned vertices", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
            Dim mesh As Mesh = Nothing
            Dim tol As Double
            If access.GetData(0, mesh) AndAlso access.GetData(1, tol) Then
                mesh = mesh.DuplicateMesh()
                ' Passing Nothing as the mask lets every vertex take part. The returned count goes
                ' to the N output, while the duplicated mesh carries the moved vertices.
                Dim cnt As Integer = mesh.Vertices.Align(tol, Nothing)
                access.SetData(0, mesh)
                access.SetData(1, cnt)
            End If
        End Sub
    End Class
End Namespace
