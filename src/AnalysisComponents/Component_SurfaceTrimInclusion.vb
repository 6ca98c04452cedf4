' Tests whether a {u,v} parameter pair lies on the trimmed region of a surface and outputs True or
' False. The point input's X and Y are read as u and v and passed to IsPointOnFace; Z is ignored.
Imports System

Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry.Intersect

Namespace AnalysisComponents
  Public Class Component_SurfaceTrimInclusion
    Inherits GH_Component

    '''<summary>
    '''Initializes a new instance of the Component_SurfaceTrimInclusion class.
    '''</summary>
    Public Sub New()
      MyBase.New("Point In Trim", "TrimInc", "Test whether a {uv} coordinate is inside the trimmed portion of a surface", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("UV Point", "P", "UV point to test for trim inclusion", GH_ParamAccess.item)
      ' The preview is hidden because the point holds parameters, not a model location.
      pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("Inclusion", "I", "Inclusion flag. TRUE if point is inside the trim boundaries.", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim srf As GH_Surface = Nothing
      Dim pt As Point3d = Point3d.Unset
      If (Not iData.GetData(0, srf)) OrElse (Not iData.GetData(1, pt)) Then Return

      ' Coordinates must be in the surface's parameter domain, such as the uvP output of Surface
      ' Closest Point, not in model space.
      If srf.IsPointOnFace(pt.X, pt.Y) Then
        iData.SetData(0, True)
      Else
        iData.SetData(0, False)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden from the toolbar while still usable in existing definitions.
        Return GH_Exposure.quinary Or GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{F881810B-96DE-4668-A95A-F9A6D683E65C}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.TrimInclusion_24x24
      End Get
    End Property
  End Class
End Namespace
