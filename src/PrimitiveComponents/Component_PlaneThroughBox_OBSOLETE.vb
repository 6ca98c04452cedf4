' Fits a planar surface through a box along a section plane, extended to cover the box plus an
' inflation margin. The box and plane are re-expressed in the box's own frame, the fit is made
' against the inflated bounding box there, and the surface is mapped back with the inverse
' transform. When no fit is found, a 2 by 2 surface on the plane is returned instead.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Parameters

Namespace PrimitiveComponents
Public Class Component_PlaneThroughBox_OBSOLETE : Inherits GH_Component

    ''' <summary>
    ''' Do not bother recreating this component.
    ''' </summary>
    Public Sub New()
        MyBase.New("Plane Through Box", "PxB", _
                   "Fit a rectangular surface through a Box.", _
                   "Surface", "Primitive")
    End Sub

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("Plane", "P", "Section plane", GH_ParamAccess.item)
        pManager.AddBoxParameter("Box", "B", "Box to intersect", GH_ParamAccess.item)
        pManager.AddNumberParameter("Inflate", "I", "Box inflation value", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddSurfaceParameter("Surfaces", "S", "Resulting planar surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        'Collect data------------------------
        Dim Inflate As Double = 0.0
        Dim sectionPlane As Plane = Plane.Unset
        Dim inputBox As Box = Box.Unset
        If Not DA.GetData(0, sectionPlane) Then Return
        If Not DA.GetData(1, inputBox) Then Return
        If Not DA.GetData(2, Inflate) Then Return

        'Validate----------------------------
        If Not sectionPlane.IsValid Then Return
        If Not RhinoMath.IsValidDouble(Inflate) Then Return
        ' Negative inflation is clamped to zero, so the box never shrinks; NaN or infinite values
        ' already ended the iteration above.
        Inflate = Math.Max(Inflate, 0.0)

        'Make transformation matrices--------
        Dim worldToBox As Transform = Transform.ChangeBasis(Plane.WorldXY, inputBox.Plane)
        ' worldToBox and boxToWorld swap the same two planes, so each undoes the other.
        Dim boxToWorld As Transform = Transform.ChangeBasis(inputBox.Plane, Plane.WorldXY)

        'Get bounded inside box coordinates----
        Dim objBox As Box = inputBox
        objBox.Transform(worldToBox)
        Dim objPlane As Plane = sectionPlane
        objPlane.Transform(worldToBox)
        Dim bbox As BoundingBox = objBox.BoundingBox
        ' Inflate grows every side of the box, so 1.0 turns a 4-unit edge into a 6-unit one.
        bbox.Inflate(Inflate)

        'Create object To return In world coords
        Dim pln As PlaneSurface = Param_Plane.PlaneThroughBox(objPlane, bbox)
        ' The fallback keeps an output on the section plane when PlaneThroughBox returns Nothing,
        ' spanning -1 to 1 on both plane axes.
        If pln Is Nothing Then pln = New PlaneSurface(objPlane, New Interval(-1, 1), New Interval(-1, 1))

        pln.Transform(boxToWorld)
        DA.SetData(0, pln)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property
#End Region

#Region "Add-in props"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{F565FD67-5A98-4b48-9EA9-2E184A9EF0E6}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.PlaneThroughBox_24x24
        End Get
    End Property
#End Region

End Class
End Namespace
