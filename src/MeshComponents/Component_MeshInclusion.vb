' Tests whether a point lies inside a mesh, using the document tolerance and the Strict flag,
' which RhinoCommon's IsPointInside uses to decide whether points lying on the surface count as
' inside. Problems with the mesh, such as being invalid or open, are reported as errors once per
' distinct mesh instance. PreviousMesh remembers the last mesh checked during one solution, and
' AfterSolveInstance clears it so the next solution checks again. The inclusion test still runs
' after an error is added.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Parameters

Namespace MeshComponents
Public Class Component_MeshInclusion : Inherits GH_Component

#Region "Constructor"
    Public Sub New()
        MyBase.New("Mesh Inclusion", "MInc", "Test a point for Mesh inclusion", "Mesh", "Analysis")
    End Sub
#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.MeshInclusion_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{01E3991D-18BD-474f-9FBD-076A8700159F}")
        End Get
    End Property
#End Region

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddMeshParameter("Mesh", "M", "Mesh for inclusion test (only closed meshes will be considered)", GH_ParamAccess.item)
        pManager.AddPointParameter("Point", "P", "Point for inclusion test", GH_ParamAccess.item)
        pManager.AddBooleanParameter("Strict", "S", "If true, then the inclusion is strict", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddBooleanParameter("Inside", "I", "Inside flag for point inclusion", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Last mesh instance whose validity was checked in the current solution; it is compared by
    ''' reference, not by geometry.
    ''' </summary>
    Private PreviousMesh As Mesh

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        ' Collect data
        Dim msh As GH_Mesh = Nothing
        Dim pt As GH_Point = Nothing
        Dim str As GH_Boolean = Nothing
        ' Any missing input, or a mesh wrapper holding no geometry, ends this iteration without
        ' output.
        If Not DA.GetData(0, msh) OrElse msh.Value Is Nothing _
            OrElse Not DA.GetData(1, pt) _
            OrElse Not DA.GetData(2, str) Then Return

        ' Analyze mesh and throw some errors
        If Not GeometryBase.GeometryReferenceEquals(msh.Value, PreviousMesh) Then
            If Not msh.IsValid Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "A mesh is invalid. Result is unpredictable.")
            ElseIf Not msh.Value.IsClosed Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "A mesh is open.")
            End If
            PreviousMesh = msh.Value
        End If

        ' Set Data
        DA.SetData(0, New GH_Boolean(msh.Value.IsPointInside(pt.Value, GH_Component.DocumentTolerance(), str.Value)))
    End Sub

    Protected Overrides Sub AfterSolveInstance()
        ' Release reference to original mesh
        PreviousMesh = Nothing
        MyBase.AfterSolveInstance()
    End Sub
#End Region

End Class
End Namespace
