' Reads one brep per iteration and reports its area and centroid, plus the centroid-based inertia
' results from RhinoCommon's AreaMassProperties, together with the numeric error estimates for
' those moments. It is hidden from the toolbar and kept so saved definitions that use its GUID
' still open.
Imports System.Drawing

Imports Grasshopper.Kernel

Imports Rhino.Geometry

Namespace AnalysisComponents

  ''' <summary>
  ''' Solves Area Moments for 2D geometry
  ''' </summary>
  Public Class Component_BRepAreaMoments_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Brep Area Moments", "AMoments", "Solve Brep area moments.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("Area", "A", "Area of Brep", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Area centroid of Brep", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia", "I", "Moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia (error)", "I±", "Errors on Moments of inertia", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary", "S", "Secondary moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary (error)", "S±", "Errors on Secondary moments", GH_ParamAccess.item)
      pManager.AddVectorParameter("Gyration", "G", "Radii of gyration", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Output indices 0 to 6 follow the registration order, so any reordering of outputs must be
    ''' mirrored here.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim brp_ As Brep = Nothing
      If Not DA.GetData(0, brp_) Then Return

      ' The single-argument overload computes every moment, which the inertia, secondary and
      ' gyration outputs all need; a null result stops the iteration with an error and no outputs.
      Dim amp_ As AreaMassProperties = AreaMassProperties.Compute(brp_)
      If amp_ Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep area mass properties could not be solved.") : Return
      End If

      ' Area is written as a magnitude, so a negative computed area is still reported as positive.
      DA.SetData(0, Math.Abs(amp_.Area))
      DA.SetData(1, amp_.Centroid)
      ' Each vector holds one value per axis, measured about axes through the centroid rather than
      ' the world origin.
      DA.SetData(2, amp_.CentroidCoordinatesMomentsOfInertia)
      DA.SetData(3, amp_.CentroidCoordinatesMomentsOfInertiaError)
      DA.SetData(4, amp_.CentroidCoordinatesSecondMoments)
      DA.SetData(5, amp_.CentroidCoordinatesSecondMomentsError)
      DA.SetData(6, amp_.CentroidCoordinatesRadiiOfGyration)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{5D2FB801-2905-4a55-9D48-BBB22C73AD13}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.AreaMoments_24x24
      End Get
    End Property
  End Class

End Namespace
