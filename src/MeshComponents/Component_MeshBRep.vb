' Meshes one Brep with a chosen set of meshing parameters and outputs a single joined mesh. The
' settings input is given a default meshing parameter set, so the component runs even when nothing
' is wired there. SolveInstance reads both inputs, meshes the Brep, appends the resulting pieces
' into one mesh and, for solid Breps, tries to close open seams before output.
Imports System
 
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Runtime

Namespace MeshComponents
    Public Class Component_MeshBRep
        Inherits GH_Component

#Region "Public Methods"

        Public Sub New()
            MyBase.New("Mesh Brep", "Mesh", "Create a mesh that approximates Brep geometry", "Mesh", "Util")
        End Sub

#End Region

#Region "Component Interface"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Brep", "B", "Brep geometry", GH_ParamAccess.item)
            Dim DefaultMeshSettings As New Grasshopper.Kernel.Parameters.Param_MeshParameters()
            ' Persistent data gives the settings input a default value, so GetData on index 1
            ' succeeds without a wire.
            DefaultMeshSettings.SetPersistentData(New Grasshopper.Kernel.Types.GH_MeshingParameters())
            pManager.AddParameter(DefaultMeshSettings, "Settings", "S", "Settings to be used by meshing algorithm", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh approximation", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim brep As Brep = Nothing
            Dim ghmeshingparameters As Grasshopper.Kernel.Types.GH_MeshingParameters = Nothing
            If Not DA.GetData(0, brep) Then Return
            If Not DA.GetData(1, ghmeshingparameters) Then Return

            ' An invalid Brep or invalid settings leave the output empty without any runtime
            ' message.
            Dim valid As Boolean = brep.IsValid AndAlso ghmeshingparameters.IsValid
            If Not valid Then Return

            Dim meshes() As Mesh = Mesh.CreateFromBrep(brep, ghmeshingparameters.Value)
            If meshes Is Nothing OrElse meshes.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Meshing failed")
                Return
            End If
            ' The returned meshes are appended into one new mesh so the output stays a single
            ' item.
            Dim m As New Mesh
            m.Append(meshes)
            ' A solid Brep should yield a closed mesh; if the joined pieces still have naked
            ' edges, they are healed within 100 times the document tolerance, e.g. 0.01 becomes
            ' 1.0.
            If Not m.IsClosed AndAlso brep.IsSolid Then m.HealNakedEdges(DocumentTolerance() * 100.0)
            DA.SetData(0, m)
        End Sub

        Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{60E7DEFA-8B21-4ee1-99AA-A9223D6134FF}")
            End Get
        End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshBrep_24x24
      End Get
    End Property

#End Region

    End Class

End Namespace
