' Reads one box and sends each of its eight corner points to its own item output.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents
Public Class Component_BoxCorners : Inherits GH_Component
    Public Sub New()
        MyBase.New("Box Corners", "Box Corners", "Extract all 8 corners of a box.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddBoxParameter("Box", "B", "Base box", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        ' SolveInstance sends corner i of Box.GetCorners to output i, so these eight registrations
        ' must follow that array's order; reordering them would relabel the corners.
        pManager.AddPointParameter("Corner A", "A", "Corner at {x=min, y=min, z=min}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner B", "B", "Corner at {x=max, y=min, z=min}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner C", "C", "Corner at {x=max, y=max, z=min}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner D", "D", "Corner at {x=min, y=max, z=min}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner E", "E", "Corner at {x=min, y=min, z=max}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner F", "F", "Corner at {x=max, y=min, z=max}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner G", "G", "Corner at {x=max, y=max, z=max}", GH_ParamAccess.item)
        pManager.AddPointParameter("Corner H", "H", "Corner at {x=min, y=max, z=max}", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(iData As IGH_DataAccess)
        ' Box is a structure, so Nothing gives its default value, and that value is only used
        ' after GetData has succeeded.
        Dim box As Box = Nothing
        If iData.GetData(0, box) Then
            Dim corners() As Point3d = box.GetCorners()
            ' The fixed bounds 0 to 7 match the eight outputs registered above; when the box
            ' cannot be read, no output is set at all.
            For index As Integer = 0 To 7
                iData.SetData(index, corners(index))
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Or combines the flags, so the component is shown in the primary group and also
            ' marked obscure.
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property


    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            ' Grasshopper matches saved components to their type by this id, so it must stay
            ' unchanged.
            Return New Guid("{A10E8CDF-7C7A-4aac-AA70-DDB7010AB231}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.BoxCorners_24x24
        End Get
    End Property
End Class
End Namespace
