' Reads a box and reports its center, diagonal, surface area, volume and how many of its three
' dimensions have zero size, or marker values when the box is invalid.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports System.Drawing

Namespace AnalysisComponents
Public Class Component_BoxProperties : Inherits GH_Component
    Public Sub New()
        MyBase.New("Box Properties", "BoxProp", "Get some properties of a box", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddBoxParameter("Box", "B", "Box to analyze", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPointParameter("Center", "C", "Center point of box", GH_ParamAccess.item)
        pManager.AddVectorParameter("Diagonal", "D", "Diagonal vector of box", GH_ParamAccess.item)
        pManager.AddNumberParameter("Area", "A", "Area of box", GH_ParamAccess.item)
        pManager.AddNumberParameter("Volume", "V", "Volume of box", GH_ParamAccess.item)
        pManager.AddIntegerParameter("Degeneracy", "d", "Degeneracy of box", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim box As Box = Box.Unset
        If DA.GetData(0, box) Then
          If box.IsValid Then
            DA.SetData(0, box.Center)
            ' Unitized parameters (0,0,0) and (1,1,1) give opposite corners, so the vector runs
            ' from the minimum to the maximum corner; a box with X 0 to 2, Y 0 to 3 and Z 0 to 4
            ' on the world XY plane gives (2,3,4).
            DA.SetData(1, box.PointAt(1.0, 1.0, 1.0) - box.PointAt(0.0, 0.0, 0.0))
            DA.SetData(2, box.Area)
            DA.SetData(3, box.Volume)
            ' Counts zero-length intervals, so the result runs from 0 to 3; for example X 0 to 2,
            ' Y 1 to 1 and Z 0 to 4 gives 1, a flat box.
            Dim count As Integer = 0
            If box.X.IsSingleton Then count += 1
            If box.Y.IsSingleton Then count += 1
            If box.Z.IsSingleton Then count += 1
            DA.SetData(4, count)
          Else
            ' An invalid box still fills every output, using Unset, NaN and -1 as markers; -1 can
            ' never come from the count above, which only runs from 0 to 3.
            DA.SetData(0, Point3d.Unset)
            DA.SetData(1, Vector3d.Unset)
            DA.SetData(2, Double.NaN)
            DA.SetData(3, Double.NaN)
            DA.SetData(4, -1)
          End If
        End If
    End Sub

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.BoxProperties_24x24
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{AF9CDB9D-9617-4827-BB3C-9EFD88C76A70}")
        End Get
    End Property
End Class
End Namespace
