Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Types

Namespace AnalysisComponents
''' <summary>
''' BRep Edges Component
''' </summary>
Public Class Component_BRepEdges
    Inherits GH_Component
  ''' <summary>
  ''' Initializes a new instance of the Component_BRepEdges class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Brep Edges", "Edges", "Extract the edge curves of a brep.", "Surface", "Analysis")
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
    pManager.AddCurveParameter("Naked", "En", "Naked edge curves", GH_ParamAccess.list)
    pManager.AddCurveParameter("Interior", "Ei", "Interior edge curves", GH_ParamAccess.list)
    pManager.AddCurveParameter("Non-Manifold", "Em", "Non-Manifold edge curves", GH_ParamAccess.list)
  End Sub

  ''' <summary>
  ''' This is the method that actually does the work.
  ''' </summary>
  ''' <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    ' First, we need to retrieve all data from the input parameters.
    ' We'll start by declaring variables and assigning them starting values.
    Dim brp As Brep = Nothing
    ' Then we need to access the input parameters individually. 
    ' When data cannot be extracted from a parameter, we should abort this method.
    If (DA.GetData(0, brp)) Then

      ' The three lists feed outputs 0, 1 and 2 in this order.
      Dim nakedCurves As New List(Of GH_Curve)()
      Dim interiorCurves As New List(Of GH_Curve)()
      Dim nonManifoldCurves As New List(Of GH_Curve)()

      For i As Integer = 0 To brp.Edges.Count - 1
        Dim edge As BrepEdge = brp.Edges(i)

        ' Naked edges border one face, interior edges two, and non-manifold edges more than two.
        ' Each edge lands in at most one list. An edge with any other valence lands in none, so
        ' the lists can total fewer than Edges.Count.
        Select Case edge.Valence
          Case EdgeAdjacency.Naked
            nakedCurves.Add(New GH_Curve(edge.DuplicateCurve()))
          Case EdgeAdjacency.Interior
            interiorCurves.Add(New GH_Curve(edge.DuplicateCurve()))
          Case EdgeAdjacency.NonManifold
            nonManifoldCurves.Add(New GH_Curve(edge.DuplicateCurve()))
        End Select


      Next

      ' All three lists are set even when empty, so a closed manifold brep gives empty Naked and
      ' Non-Manifold outputs.
      DA.SetDataList(0, nakedCurves)
      DA.SetDataList(1, interiorCurves)
      DA.SetDataList(2, nonManifoldCurves)
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{0148A65D-6F42-414a-9DB7-9A9B2EB78437}")
    End Get
  End Property

  ''' <summary>
  ''' Provides an Icon for every component that will be visible in the User Interface.
  ''' Icons need to be 24x24 pixels.
  ''' </summary>
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.BRepEdges_24x24
    End Get
  End Property
End Class


End Namespace
