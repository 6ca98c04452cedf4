' Reads one brep and an isocurve density, clamps the density to a fixed range, and outputs the
' brep's wireframe curves as a list, or a warning instead when no curves come back.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents
Public Class Component_BRepWireframe : Inherits GH_Component

    Public Sub New()
        MyBase.New("Brep Wireframe", "Wires", "Extract the wireframe curves of a brep.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
        ' The default of -1 is also the lowest value SolveInstance lets through to GetWireframe.
        pManager.AddIntegerParameter("Density", "D", "Wireframe isocurve density", GH_ParamAccess.item, -1)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddCurveParameter("Wireframe", "W", "Wireframe curves", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim brep As Brep = Nothing
        Dim density As Integer = -1
        ' Both inputs must be read; if either fails, no output is set for this iteration.
        If DA.GetData(0, brep) AndAlso DA.GetData(1, density) Then
            ' These two lines clamp the density to -1 through 99: for example 150 becomes 99, -5
            ' becomes -1, and 12 passes unchanged.
            density = Math.Max(density, -1)
            density = Math.Min(density, 99)
            Dim wires() As Curve = brep.GetWireframe(density)
            ' A Nothing or empty array leaves the output empty and raises a warning, so the user
            ' sees why nothing came out.
            If wires Is Nothing OrElse wires.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No wireframe curves could be extracted from the object")
                Return
            End If
            DA.SetDataList(0, wires)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            ' Or combines the flags, so the component is listed with the secondary group and also
            ' marked obscure.
            Return GH_Exposure.secondary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{AC750E41-2450-4f98-9658-98FEF97B01B2}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.BRepWireframe_24x24
        End Get
    End Property
End Class
End Namespace
