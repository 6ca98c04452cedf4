' Builds a rectangular planar surface on a base plane from two coordinate intervals along the
' plane's X and Y axes. The defaults give a 20 by 20 square centred on the World XY origin. Any
' invalid input ends the iteration without output. Reversed intervals are flipped, and near-zero
' widths give a warning instead of a surface.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Parameters

Namespace PrimitiveComponents
Public Class Component_PlaneSurface
    Inherits GH_Component

#Region "Constructor"

    Public Sub New()
        MyBase.New("Plane Surface", "PlaneSrf", "Create a plane surface", "Surface", "Primitive")
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{439A55A5-2F9E-4f66-9DE2-32F24FEC2EF5}")
        End Get
    End Property

#End Region

#Region "Overrides"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("Plane", "P", "Surface base plane", GH_ParamAccess.item, Plane.WorldXY)
        pManager.AddIntervalParameter("X Size", "X", "Dimensions in X direction", GH_ParamAccess.item, New Interval(-10, 10))
        pManager.AddIntervalParameter("Y Size", "Y", "Dimensions in Y direction", GH_ParamAccess.item, New Interval(-10, 10))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddSurfaceParameter("Plane", "P", "Resulting plane surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.PlaneSurface_24x24
        End Get
    End Property

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim basePlane As Plane = Plane.Unset
        Dim xsize As Interval = Interval.Unset, ysize As Interval = Interval.Unset
        If Not DA.GetData(0, basePlane) Then Return
        If Not DA.GetData(1, xsize) Then Return
        If Not DA.GetData(2, ysize) Then Return
        If Not basePlane.IsValid Then Return
        If Not xsize.IsValid Then Return
        If Not ysize.IsValid Then Return

        ' A decreasing interval such as (10, -10) has length -20 and is swapped to (-10, 10), so
        ' the surface is built from increasing domains.
        If xsize.Length < 0.0 Then xsize.Swap()
        If ysize.Length < 0.0 Then ysize.Swap()

        ' Widths below 1e-12 are treated as zero, for example an interval (3, 3), since such a
        ' surface would have no area.
        If xsize.Length < 0.000000000001 OrElse ysize.Length < 0.000000000001 Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane surface cannot be constructed with zero dimensions")
            Return
        End If

        ' The intervals are coordinates in the plane, so (-10, 10) spans 10 units on each side of
        ' the plane origin.
        Dim pln As New PlaneSurface(basePlane, xsize, ysize)
        DA.SetData(0, pln)
    End Sub

#End Region

End Class
End Namespace
