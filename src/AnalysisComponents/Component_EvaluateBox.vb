Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry


Namespace AnalysisComponents
Public Class Component_EvaluateBox : Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_EvaluateBox class.
    ''' </summary>
    Public Sub New()
        MyBase.New("Evaluate Box", "Box", "Evaluate a box in normalised {UVW} space.", "Surface", "Analysis")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddBoxParameter("Box", "B", "Base box", GH_ParamAccess.item)
        pManager.AddNumberParameter("U parameter", "U", "{u} parameter (values between 0.0 and 1.0 are inside the box)",
                                    GH_ParamAccess.item, 0.5)
        pManager.AddNumberParameter("V parameter", "V", "{v} parameter (values between 0.0 and 1.0 are inside the box)",
                                    GH_ParamAccess.item, 0.5)
        pManager.AddNumberParameter("W parameter", "W", "{w} parameter (values between 0.0 and 1.0 are inside the box)",
                                    GH_ParamAccess.item, 0.5)
    End Sub


    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddPlaneParameter("Plane", "Pl", "Plane at {uvw} coordinate", GH_ParamAccess.item)
        pManager.AddPointParameter("Point", "Pt", "Point at {uvw} coordinate", GH_ParamAccess.item)
        pManager.AddBooleanParameter("Include", "I", "True if point is inside or on box", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        ' First, we need to retrieve all data from the input parameters.
        ' We'll start by declaring variables and assigning them starting values.

        Dim box As Box = Box.Unset
        ' The NaN starts fail the IsValidDouble check below unless an input supplies a value. The
        ' inputs default to 0.5.
        Dim u As Double = Double.NaN
        Dim v As Double = Double.NaN
        Dim w As Double = Double.NaN

        ' Then we need to access the input parameters individually. 
        ' When data cannot be extracted from a parameter, we should abort this method.
        If DA.GetData(0, box) AndAlso DA.GetData(1, u) AndAlso DA.GetData(2, v) AndAlso DA.GetData(3, w) Then

            ' We should now validate the data and change it if needed.
            If box.IsValid AndAlso RhinoMath.IsValidDouble(u) AndAlso RhinoMath.IsValidDouble(v) AndAlso
               RhinoMath.IsValidDouble(w) Then

                ' Is point inside box?
                Dim inside As Boolean = True
                ' Inside is decided on the normalised values, so this test must run before u, v
                ' and w are overwritten below. The bounds are inclusive: 0 and 1 count as on the
                ' box.
                If u < 0.0 OrElse u > 1.0 OrElse v < 0.0 OrElse v > 1.0 OrElse w < 0.0 OrElse w > 1.0 Then
                    inside = False
                End If

                ' Evaluate box
                u = box.X.ParameterAt(u)
                ' Each normalised value is mapped onto its box interval: with X = 2..6, u = 0.25
                ' gives 3. Values outside 0..1 extrapolate, so u = 1.5 gives 8 and points outside
                ' the box are still evaluated.
                v = box.Y.ParameterAt(v)
                w = box.Z.ParameterAt(w)


                ' pl is a copy of the box plane, since Plane is a structure. Moving its origin
                ' leaves the box untouched and keeps the box orientation.
                Dim pl As Plane
                pl = box.Plane
                ' PointAt works in the plane's own axes, which matches how the box intervals are
                ' measured.
                pl.Origin = pl.PointAt(u, v, w)

                ' Finally assign the results to the output parameters.
                DA.SetData(0, pl)
                ' The output point is the shifted plane origin, so Point and Plane always agree.
                DA.SetData(1, pl.Origin)
                DA.SetData(2, inside)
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
            Return New Guid("{13B40E9C-3AED-4669-B2E8-60BD02091421}")
        End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon As Bitmap
        Get
            Return My.Resources.EvaluateBox_24x24
        End Get
    End Property
End Class
End Namespace
