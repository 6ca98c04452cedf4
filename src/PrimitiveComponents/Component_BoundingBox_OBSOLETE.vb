' Outputs the world-aligned bounding box of one geometry item as a box. Invalid geometry produces
' neither output nor message, while geometry whose bounding box cannot be computed produces a
' warning. Hidden exposure keeps the component off the toolbar, while the fixed ComponentGuid
' still lets documents that contain it load it.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Drawing
Imports Grasshopper.Kernel.Parameters

Namespace PrimitiveComponents
Public Class Component_BoundingBox_OBSOLETE : Inherits GH_Component

    ''' <summary>
    ''' Do not bother recreating this component.
    ''' </summary>
    Public Sub New()
        MyBase.New("Bounding Box [OBSOLETE]", "BBox", _
                   "Solve world oriented geometry bounding boxes.", _
                   "Surface", "Primitive")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddGeometryParameter("Content", "C", "Geometry to contain", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddBoxParameter("Box", "B", "World aligned bounding box", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
        Dim goo As IGH_GeometricGoo = Nothing
        If Not DA.GetData(0, goo) Then Return
        ' Invalid geometry is dropped silently, unlike an invalid bounding box below.
        If Not goo.IsValid Then Return

        ' Boundingbox is aligned to the world axes, so a rotated object gets a box larger than its
        ' own extents.
        Dim bb As BoundingBox = goo.Boundingbox
        If bb.IsValid Then
            Dim box As New GH_Box(bb)
            DA.SetData(0, box)
        Else
            MyBase.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Bounding box for GH_Geometry could not be calculated")
        End If
    End Sub
#End Region

#Region "Add-in properties"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{9D375779-649D-49f1-BAAF-04560A51CD3D}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.BoundingBox_24x24
        End Get
    End Property
#End Region

End Class
End Namespace
