' Reads a box and splits it into its base plane and the three intervals that bound it along that
' plane's axes.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents
Public Class Component_DeconstructBox : Inherits GH_Component

    Public Sub New()
        MyBase.New("Deconstruct Box", "DeBox", "Deconstruct a box into its constituent parts.", "Surface",
            "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddBoxParameter("Box", "B", "Base box", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPlaneParameter("Plane", "P", "Box plane", GH_ParamAccess.item)
        pManager.AddIntervalParameter("X", "X", "{x} dimension of box", GH_ParamAccess.item)
        pManager.AddIntervalParameter("Y", "Y", "{y} dimension of box", GH_ParamAccess.item)
        pManager.AddIntervalParameter("Z", "Z", "{z} dimension of box", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim box As Box = Box.Unset
        If DA.GetData(0, box) Then
            ' An invalid box sets no outputs at all, whereas the Box Properties component writes
            ' marker values in that case.
            If box.IsValid Then
                DA.SetData(0, box.Plane)
                ' X, Y and Z are intervals in the plane's own coordinates, so a box 2 wide
                ' centered on the plane origin reports X as -1 to 1.
                DA.SetData(1, box.X)
                DA.SetData(2, box.Y)
                DA.SetData(3, box.Z)
            End If
        End If
    End Sub


    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Grasshopper matches saved components to their type by this id, so it must stay
            ' unchanged.
            Return New Guid("{DB7D83B1-2898-4ef9-9BE5-4E94B4E2048D}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.DecomposeBox_24x24
        End Get
    End Property
End Class
End Namespace
