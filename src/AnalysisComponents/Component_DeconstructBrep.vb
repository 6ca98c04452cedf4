Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Types

Namespace AnalysisComponents
''' <summary>
''' Brep Deconstruction Component
''' </summary>
Public Class Component_DeconstructBrep
  Inherits GH_Component
  ''' <summary>
  ''' Initializes a new instance of the Component_DeconstructBrep class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Deconstruct Brep", "DeBrep", "Deconstruct a brep into its constituent parts.", "Surface", "Analysis")
  End Sub


  ''' <summary>
  ''' Registers all the input parameters for this component.
  ''' </summary>
  ''' <param name="pManager"></param>
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
  End Sub

  ''' <summary>
  ''' Registers all the output parameters for this component.
  ''' </summary>
  ''' <param name="pManager"></param>
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddSurfaceParameter("Faces", "F", "Faces of Brep", GH_ParamAccess.list)
    pManager.AddCurveParameter("Edges", "E", "Edges of Brep", GH_ParamAccess.list)
    pManager.AddPointParameter("Vertices", "V", "Vertices of Brep", GH_ParamAccess.list)
  End Sub

  ''' <summary>
  ''' This method deconstucts the brep.
  ''' </summary>
  ''' <param name="access">The DA object is used to retrieve from inputs and store in outputs.</param>
  Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)
    Dim brep As Brep = Nothing
    ' Without a brep all three outputs stay empty. Faces, edges and vertices are each read from
    ' the input brep independently of one another.
    If access.GetData(0, brep) Then
      Dim faces As New List(Of GH_Brep)()
      For i As Integer = 0 To brep.Faces.Count - 1
        ' Each face becomes its own single-face brep; False skips copying the face's render
        ' meshes.
        faces.Add(New GH_Brep(brep.Faces(i).DuplicateFace(False)))
      Next
      access.SetDataList(0, faces)
      ' Every edge is returned here regardless of valence, unlike Brep Edges, which splits them
      ' into naked, interior and non-manifold.
      Dim edges() As Curve = brep.DuplicateEdgeCurves()
      access.SetDataList(1, edges)
      ' Vertices come out as points only; which edges meet at them is not kept.
      Dim vertices() As Point3d = brep.DuplicateVertices()
      access.SetDataList(2, vertices)
    End If
  End Sub


  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{8D372BDC-9800-45e9-8A26-6E33C5253E21}")
    End Get
  End Property

  ''' <summary>
  ''' Provides an Icon for every component that will be visible in the User Interface.
  ''' Icons need to be 24x24 pixels.
  ''' </summary>
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.BRepExplode_24x24
    End Get
  End Property
End Class


End Namespace
