' Builds a sphere mesh out of six square grid patches, one per face of an enclosing cube. One
' planar grid on the cube's top face has its vertices snapped onto a sphere at the world origin,
' with radial normals. It is then appended six times while being rotated in place between appends,
' and the finished mesh is mapped from world XY onto the base plane.
Option Strict On

Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshSphere2
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub New()
            MyBase.New("Mesh Sphere Ex", "MSphereEx", "Create a mesh sphere from square patches.", "Mesh", "Primitive")
        End Sub

        Public Sub SetInitCode(ByVal code As String) Implements IGH_InitCodeAware.SetInitCode
            Me.AssignInitCodeToInputParameter(2, code)
            Me.AssignInitCodeToInputParameter(3, code)
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddPlaneParameter("Base", "B", "Base plane", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddNumberParameter("Radius", "R", "Radius of mesh sphere", GH_ParamAccess.item, 10.0)
            pManager.AddIntegerParameter("Count", "C", "Number of faces along each patch edge", GH_ParamAccess.item, 5)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh sphere", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim bas As Plane = Plane.Unset
            Dim rad As Double = Double.NaN
            Dim cnt As Integer = 0
            If Not DA.GetData(0, bas) Then Return
            If Not DA.GetData(1, rad) Then Return
            If Not DA.GetData(2, cnt) Then Return
            If Not bas.IsValid Then Return
            If Not RhinoMath.IsValidDouble(rad) Then Return

            ' A negative radius is used by its size. The Max keeps a zero radius above zero, so
            ' the grid intervals never collapse to a point.
            rad = Math.Abs(rad)
            rad = Math.Max(rad, 1.401298464324817E-42)

            ' Counts below one are raised to one with a warning instead of failing, which gives
            ' six single-face patches.
            If cnt < 1 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "At least one face is required.")
                cnt = 1
            End If

            Dim sphere As New Sphere(Plane.WorldXY, rad)

            Dim bpln As Plane = Plane.WorldXY : bpln.OriginZ = rad
            ' Square grid of cnt by cnt faces spanning -rad to rad in X and Y at height rad, which
            ' is the top face of the enclosing cube. With cnt = 5, each patch has 36 vertices and
            ' 25 faces, so the sphere has 216 vertices and 150 faces.
            Dim mesh As Mesh = Mesh.CreateFromPlane(bpln, New Interval(-rad, rad), New Interval(-rad, rad), cnt, cnt)

            mesh.Normals.Clear()

            For i As Integer = 0 To mesh.Vertices.Count - 1
                Dim vtx As Point3d = mesh.Vertices.Point3dAt(i)
                ' With the sphere centred at the origin, the closest point moves the vertex
                ' radially. For example, the corner (rad, rad, rad) lands at rad/√3 on each axis.
                vtx = sphere.ClosestPoint(vtx)

                ' The centre is the origin, so the unitized position is the outward surface
                ' normal.
                Dim nrm As New Vector3d(vtx.X, vtx.Y, vtx.Z)
                nrm.Unitize()

                mesh.Vertices.SetVertex(i, vtx)
                mesh.Normals.SetNormal(i, nrm)
            Next

            Dim result As New Mesh()
            result.Append(mesh)
            ' Rotations accumulate on the same mesh. Quarter turns about Y carry the top patch to
            ' +X, then -Z, then -X, a quarter turn about Z carries it to -Y, and a half turn to
            ' +Y. Each patch keeps its own seam vertices because nothing welds them.
            mesh.Rotate(Math.PI / 2.0, Vector3d.YAxis, Point3d.Origin)
            result.Append(mesh)
            mesh.Rotate(Math.PI / 2.0, Vector3d.YAxis, Point3d.Origin)
            result.Append(mesh)
            mesh.Rotate(Math.PI / 2.0, Vector3d.YAxis, Point3d.Origin)
            result.Append(mesh)
            mesh.Rotate(Math.PI / 2.0, Vector3d.ZAxis, Point3d.Origin)
            result.Append(mesh)
            mesh.Rotate(Math.PI, Vector3d.ZAxis, Point3d.Origin)
            result.Append(mesh)

            ' The sphere is built around the world origin and then mapped, so the base plane's
            ' origin becomes the sphere centre.
            Dim xform As Transform = Transform.PlaneToPlane(Plane.WorldXY, bas)
            result.Transform(xform)

            DA.SetData(0, result)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{76F85EE4-5A88-4511-8BA7-30DF07E50533}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshSphereEx_24x24
            End Get
        End Property
    End Class

End Namespace
