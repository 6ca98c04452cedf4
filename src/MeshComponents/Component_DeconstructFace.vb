' Splits a single mesh face into the vertex indices it refers to. Each index goes to its own
' integer output, in A, B, C, D order. A face that fails its validity check produces no outputs,
' so downstream components see no data rather than partial indices.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace MeshComponents
Public Class Component_DeconstructFace
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Deconstruct Face", "DeFace", "Deconstruct a mesh face into its four corner indices.",
               "Mesh", "Analysis")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddMeshFaceParameter("Face", "F", "Mesh face", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddIntegerParameter("Corner A", "A", "Index of first face vertex", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Corner B", "B", "Index of second face vertex", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Corner C", "C", "Index of third face vertex", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Corner D", "D", "Index of fourth face vertex (identical to C if face is a triangle)", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    ' Get data
    Dim mf As Rhino.Geometry.MeshFace = Nothing
    ' Returning here leaves every output empty when no face arrives.
    If Not DA.GetData(0, mf) Then Return

    ' Check data
    If Not mf.IsValid() Then Return

    ' Process data
    DA.SetData(0, mf.A)
    DA.SetData(1, mf.B)
    DA.SetData(2, mf.C)
    ' For a triangle, D repeats C, so a face with A=0, B=1, C=2 yields 0, 1, 2, 2.
    DA.SetData(3, mf.D)
  End Sub

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      ' Saved documents identify the component by this GUID, so changing it stops existing files
      ' from finding this component.
      Return New Guid("{AAB142B1-B870-46de-8E86-654C9A554D90}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.MeshFaceCorners_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
