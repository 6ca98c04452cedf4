Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace MeshComponents
''' <summary>
''' Hidden component with no icon. It colours each vertex by the depth from that vertex, along its
''' reversed normal, to where the ray next hits the mesh.
''' </summary>
Public Class Component_MeshDepth
    Inherits GH_Component

#Region "Constructor"

    Public Sub New()
        MyBase.New("Mesh Depth", "MDepth", "Validate the depth of a mesh.", "Mesh", "Analysis")
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides an Icon for the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.hidden
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{07A3B2A0-C4D0-4638-9044-39AC4681E782}")
        End Get
    End Property

#End Region

#Region "I/O"

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddMeshParameter("Mesh", "M", "Mesh for inclusion test (only closed meshes will be considered)", GH_ParamAccess.item)
        pManager.AddNumberParameter("Minimum", "Min", "Minimum valid mesh depth.", GH_ParamAccess.item, 1.0)
        pManager.AddNumberParameter("Maximum", "Max", "Maximum valid mesh depth.", GH_ParamAccess.item, 10.0)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddMeshParameter("Mesh", "M", "Coloured mesh", GH_ParamAccess.item)
        pManager.AddBooleanParameter("Valid", "V", "True if mesh does not exceed limits", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
        Dim m As Rhino.Geometry.Mesh = Nothing
        Dim min As Double = 0.0
        Dim max As Double = Double.MaxValue

        If Not DA.GetData(0, m) Then Return
        If Not DA.GetData(1, min) Then Return
        If Not DA.GetData(2, max) Then Return

        'Sanity
        min = Math.Max(min, 0.0)
        max = Math.Max(max, 0.0)
        If max <= min Then
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Maximum valid depth must be greater than the minimum valid depth.")
            Return
        End If

        Dim gradient As Grasshopper.GUI.Gradient.GH_Gradient = CreateGradient(min, max)

        ' The input mesh may be shared with other components, so the depths colour a copy.
        m = m.DuplicateMesh()
        ' Any existing vertex colours are replaced with white before depths are applied.
        m.VertexColors.CreateMonotoneMesh(Drawing.Color.White)

        ' The ray starts 0.02 model units inside so it does not hit the faces at the vertex
        ' itself. The offset is added back: a hit 1.48 from the ray start gives a depth of 1.5.
        Dim tol As Double = 0.02
        Dim valid As Boolean = True
        For i = 0 To m.Vertices.Count - 1
            Dim p As Point3d = m.Vertices.Point3dAt(i)
            Dim v As Vector3d = m.Normals(i) * -1.0F
            Dim r As New Ray3d(p + v * tol, v)
            Dim t As Double = Intersection.MeshRay(m, r)
            ' A miss (a negative or non-finite ray parameter) takes the gradient's far end (DarkBlue).
            If Not RhinoMath.IsValidDouble(t) OrElse t < 0 Then
                valid = False
                m.VertexColors.SetColor(i, gradient.ColourAt(Double.MaxValue))
            Else
                Dim hitLocation As Point3d = r.PointAt(t)
                Dim dist As Double = hitLocation.DistanceTo(r.Position) + tol
                m.VertexColors.SetColor(i, gradient.ColourAt(dist))
                If dist < min OrElse dist > max Then valid = False
            End If
        Next

        DA.SetData(0, m)
        DA.SetData(1, valid)
    End Sub

    ''' <summary>
    ''' Create a gradient based on a min-max distance.
    ''' </summary>
    ''' <param name="min">Minimum, colours lower than this value red.</param>
    ''' <param name="max">Maximum, colours higher than this value blue.</param>
    ''' <returns>Gradient.</returns>
    Private Function CreateGradient(min As Double, max As Double) As Grasshopper.GUI.Gradient.GH_Gradient
        ' The gradient steps from OrangeRed to PaleGreen at min and from DarkGreen to Cyan at max.
        ' For min 1 and max 10, the green grips sit at 2.8, 4.6, 6.4 and 8.2.
        Dim gradient As New Grasshopper.GUI.Gradient.GH_Gradient

        ' When min is 0, the min grip already sits at 0, so no Crimson grip is added.
        If min > 0 Then
            gradient.AddGrip(0, Drawing.Color.Crimson)
        End If

        gradient.AddGrip(min, Drawing.Color.OrangeRed, Drawing.Color.PaleGreen)
        gradient.AddGrip(min + 0.2 * (max - min), Drawing.Color.LawnGreen)
        gradient.AddGrip(min + 0.4 * (max - min), Drawing.Color.YellowGreen)
        gradient.AddGrip(min + 0.6 * (max - min), Drawing.Color.DarkSeaGreen)
        gradient.AddGrip(min + 0.8 * (max - min), Drawing.Color.ForestGreen)
        gradient.AddGrip(max, Drawing.Color.DarkGreen, Drawing.Color.Cyan)

        ' This guard keeps max * 1.5 and max * 2.0 from overflowing to infinity when max is
        ' Double.MaxValue.
        If max < Double.MaxValue Then
            gradient.AddGrip(max * 1.5, Drawing.Color.SkyBlue)
            gradient.AddGrip(max * 2.0, Drawing.Color.Blue)
        End If

        gradient.AddGrip(Double.MaxValue, Drawing.Color.DarkBlue)

        Return gradient
    End Function

#End Region

End Class
End Namespace
