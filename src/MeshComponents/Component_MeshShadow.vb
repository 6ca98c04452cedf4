' Casts the outline of a mesh along a light direction onto a receiving plane and returns the
' shadow contours as polylines. SolveInstance first takes the mesh outline on a helper plane whose
' normal is the light direction. It then slides each outline point along the light until it meets
' the receiving plane, so oblique light stretches the shadow.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshShadow
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Mesh Shadow", "MShadow", "Compute the shadow outline for a mesh object", "Mesh", "Util")
        End Sub

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshShadow_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C3DCE3E8-C9CC-413c-A93F-732434282FDD}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh for shadow casting", GH_ParamAccess.item)
            ' The defaults are light pointing straight down onto the world XY plane, which gives a
            ' plain top-down footprint.
            pManager.AddVectorParameter("Light", "L", "Direction of light rays", GH_ParamAccess.item, -Vector3d.ZAxis)
            pManager.AddPlaneParameter("Plane", "P", "Plane that receives the shadows", GH_ParamAccess.item, Plane.WorldXY)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddCurveParameter("Outlines", "O", "Shadow contours", GH_ParamAccess.list)
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim msh As Mesh = Nothing
            Dim lgt As Vector3d = Vector3d.Unset
            Dim pln As Plane = Plane.Unset

            DA.GetData(0, msh)
            If Not DA.GetData(1, lgt) Then Return
            If Not DA.GetData(2, pln) Then Return

            If Not lgt.IsValid Then Return
            If Not pln.IsValid Then Return
            If msh Is Nothing Then Return

            ' Plane through the receiving plane's origin with the light as its normal, so the
            ' outline is taken as seen along the light rays.
            Dim bp As New Plane(pln.Origin, lgt)

            Dim rgns() As Polyline = msh.GetOutlines(bp)
            If rgns Is Nothing OrElse rgns.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Shadows were not cast onto the plane")
                Return
            End If

            For i As Integer = 0 To rgns.Length - 1
                Dim r As Polyline = rgns(i)
                For j As Integer = 0 To r.Count - 1
                    ' The line runs from the vertex to vertex plus light, and LinePlane treats it
                    ' as unbounded, so t may be negative or larger than 1. Example: vertex
                    ' (0,0,5), light (0,0,-1) and plane XY give t = 5 and the point (0,0,0).
                    Dim ray As New Line(r(j), lgt)
                    Dim t As Double
                    ' When no intersection is found, for instance light parallel to the receiving
                    ' plane, the vertex keeps its helper-plane position.
                    If Intersect.Intersection.LinePlane(ray, pln, t) Then
                        r(j) = ray.PointAt(t)
                    End If
                Next
            Next
            DA.SetDataList(0, rgns)
        End Sub
    End Class
End Namespace
