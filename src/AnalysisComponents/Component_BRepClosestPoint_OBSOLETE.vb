' Finds the point on a brep nearest to a sample point, and the straight-line distance between the
' two. SolveInstance stops with no message if either input is missing. It reports an error instead
' of outputs when the closest-point query fails.
Imports System.Collections.Generic
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace AnalysisComponents
  Public Class Component_BRepClosestPoint_OBSOLETE
    Inherits GH_Component
#Region "Constructor"
    Public Sub New()
      MyBase.New("Brep Closest Point", "Brep CP", "Find the closest point on a brep", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddPointParameter("Point", "P", "Sample point", GH_ParamAccess.item)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddPointParameter("Point", "P", "Closest point", GH_ParamAccess.item)
      pManager.AddNumberParameter("Distance", "D", "Distance between sample point and Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim PT As New Point3d(Point3d.Unset) ' New Point Unset
      'retrieving from grasshopper environment
      Dim B As Brep = Nothing
      If Not iData.GetData(0, PT) Then Return
      If Not iData.GetData(1, B) Then Return
      ' compute the closest point
      Dim CP As Point3d = B.ClosestPoint(PT) 'Returns the closest point on this brep
      ' On failure the query returns an unset point, which IsValid rejects, so no outputs are
      ' written for that case.
      If Not CP.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep.GetClosestPoint failed")
        Return
      End If
      ' output given to grasshopper
      iData.SetData(0, CP)
      ' Distance is Euclidean: a sample at (0,0,5) with closest point (0,0,0) gives 5, and a
      ' sample lying on the brep gives 0.
      iData.SetData(1, PT.DistanceTo(CP))
    End Sub
#End Region
#Region "Component properties"
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{CDD5D441-3BAD-4f19-A370-6CF180B6F0FA}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.BRepClosestPoint_24x24
      End Get
    End Property
    ''' <summary>
    ''' Extra search terms for the component search, added to the names given in the constructor.
    ''' </summary>
    Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
      Get
        Return {"CP", "Nearest"}
      End Get
    End Property
#End Region
  End Class
End Namespace
