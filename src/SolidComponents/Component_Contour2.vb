' Slices a Brep, surface or mesh with planes parallel to a base plane, placed either at explicit
' offsets along its normal or at running sums of step distances. Each requested plane gets one
' tree branch. The slicing is delegated to Component_Contour1.Contour, and one
' MeshIntersectionCache is shared across all planes of a solve.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace SolidComponents
  Public Class Component_Contour2
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Contour (ex)", "Contour",
        "Create a set of Brep or Mesh contours",
        "Intersect", "Mathematical")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Contour2_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{246CDA78-5E88-4087-BA09-AE082BBC4AF8}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGeometryParameter("Shape", "S", "Brep or Mesh to contour",
        GH_ParamAccess.item)
      pManager.AddPlaneParameter("Plane", "P", "Base plane for contours",
        GH_ParamAccess.item, Plane.WorldXY)
      pManager.AddNumberParameter("Offsets", "O", "Contour offsets from base plane (if omitted, you must specify distances instead)",
        GH_ParamAccess.list)
      pManager.AddNumberParameter("Distances", "D", "Distances between contours (if omitted, you must specify offset instead)",
        GH_ParamAccess.list)
      pManager.Param(2).Optional = True
      pManager.Param(3).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddCurveParameter("Contours", "C", "Resulting contours (grouped by section)",
        GH_ParamAccess.tree)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim shape As IGH_GeometricGoo = Nothing
      Dim plane As Plane = Rhino.Geometry.Plane.Unset
      Dim offsets As New List(Of Double)
      Dim distances As New List(Of Double)

      If Not DA.GetData(0, shape) Then Return
      If Not DA.GetData(1, plane) Then Return
      ' Both lists are optional, so a failed read leaves that list empty; the check below requires
      ' at least one to have items.
      DA.GetDataList(2, offsets)
      DA.GetDataList(3, distances)
      If Not plane.IsValid Then Return
      If offsets.Count = 0 AndAlso distances.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning,
                          "You either have to specify Distances or Offsets")
        Return
      End If

      Dim output As New GH_Structure(Of GH_Curve)()
      ' Paths follow the same scheme as Component_Contour1: the iteration index replaces the first
      ' element of the target path, and each plane adds its list index.
      Dim pth As GH_Path = DA.ParameterTargetPath(0)
      pth = pth.AppendElement(DA.Iteration)
      pth = pth.CullFirstElement()

      Using intersection_cache As New MeshIntersectionCache()
        ' When both lists are given, offsets take precedence and distances are ignored.
        If offsets.Count > 0 Then
          For i As Integer = 0 To offsets.Count - 1
            ' Escape is polled every 64th plane; pressing it aborts the whole solution with no
            ' output.
            If i Mod 64 = 0 AndAlso GH_Document.IsEscapeKeyDown Then
              Dim doc = OnPingDocument()
              If doc Is Nothing Then Exit Sub
              doc.RequestAbortSolution()
              Exit Sub
            End If
            ' Plane is a value type, so p is a copy, and only its origin moves, keeping the base
            ' plane's axes. Every offset gets a branch even when it cuts nothing, so branch i
            ' always matches offsets(i).
            Dim p As Plane = plane
            p.Origin = plane.Origin + offsets(i) * plane.Normal
            Dim contours = Component_Contour1.Contour(shape, p, intersection_cache)
            If contours Is Nothing Then contours = New List(Of GH_Curve)()
            output.AppendRange(contours, pth.AppendElement(i))
          Next
        Else
          ' Distances accumulate, so the first contour sits one step from the base plane rather
          ' than on it: distances 1, 2, 3 put planes at 1, 3 and 6 along the normal.
          Dim shift As Double = 0.0
          For i As Integer = 0 To distances.Count - 1
            If i Mod 64 = 0 AndAlso GH_Document.IsEscapeKeyDown Then
              Dim doc = OnPingDocument()
              If doc Is Nothing Then Exit Sub
              doc.RequestAbortSolution()
              Exit Sub
            End If
            shift += distances(i)
            Dim p As Plane = plane
            p.Origin = plane.Origin + shift * plane.Normal
            Dim contours = Component_Contour1.Contour(shape, p, intersection_cache)
            If contours Is Nothing Then contours = New List(Of GH_Curve)()
            output.AppendRange(contours, pth.AppendElement(i))
          Next
        End If
      End Using
      DA.SetDataTree(0, output)
    End Sub
  End Class
End Namespace
