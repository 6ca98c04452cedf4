' Finds the closest point on a surface to a sample point and outputs it, its {u,v} parameters as a
' point, and the distance. The search runs on the brep form of the surface. When it lands on an
' edge, loop, trim or vertex, the point is projected onto the face again so that u and v are face
' parameters.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace AnalysisComponents
  Public Class Component_SurfaceClosestPoint
    Inherits GH_Component

    '''<summary>
    '''Initializes a new instance of the Component_SurfaceClosestPoint class.
    '''</summary>
    Public Sub New()
      MyBase.New("Surface Closest Point", "Srf CP", "Find the closest point on a surface.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddPointParameter("Point", "P", "Sample point", GH_ParamAccess.item)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddPointParameter("Point", "P", "Closest point", GH_ParamAccess.item)
      pManager.AddPointParameter("UV Point", "uvP", "{uv} coordinates of closest point", GH_ParamAccess.item)
      pManager.AddNumberParameter("Distance", "D", "Distance between sample point and surface", GH_ParamAccess.item)
      ' Hides the preview of the uv point, whose coordinates are parameters rather than a model
      ' location.
      pManager.HideParameter(1)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim pt As Point3d = Point3d.Unset
      Dim srf As GH_Surface = Nothing
      If (Not iData.GetData(0, pt)) OrElse (Not iData.GetData(1, srf)) Then Return

      Dim u As Double, v As Double
      Dim n As Vector3d
      Dim component_index As ComponentIndex
      Dim closest_point As Point3d
      ' Value is the brep form of the surface.
      Dim rc = srf.Value.ClosestPoint(pt, closest_point, component_index, u, v, [Double].MaxValue, n)
      If Not rc Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep.GetClosestPoint failed")
        Return
      End If
      ' For these components Brep.ClosestPoint gives parameters of that edge, trim or vertex
      ' rather than face u,v, so the face is queried again with the point found.
      If component_index.ComponentIndexType = ComponentIndexType.BrepEdge OrElse component_index.ComponentIndexType = ComponentIndexType.BrepLoop OrElse component_index.ComponentIndexType = ComponentIndexType.BrepTrim OrElse component_index.ComponentIndexType = ComponentIndexType.BrepVertex Then
        rc = srf.Face.ClosestPoint(closest_point, u, v)
        If Not rc Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.[Error], "Surface.GetClosestPoint failed")
          Return
        End If
        ' Re-evaluating from u,v makes the point output agree with the uvP output.
        closest_point = srf.Face.PointAt(u, v)
      End If

      iData.SetData(0, closest_point)
      ' u and v go into X and Y with Z set to 0, the form the Point In Trim component reads back.
      iData.SetData(1, New Point3d(u, v, 0))
      ' Distance is measured to the final point; a sample at (1,2,3) with closest point (1,2,0)
      ' gives 3.
      iData.SetData(2, pt.DistanceTo(closest_point))
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quarternary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4A9E9A8E-0943-4438-B360-129C30F2BB0F}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SurfaceClosestPoint_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
      Get
        Return {"CP", "Nearest"}
      End Get
    End Property
  End Class
End Namespace
