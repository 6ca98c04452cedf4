' Classifies a geometric shape as inside, intersecting or outside a brep and outputs the Relation
' as an integer. SolveInstance switches on the shape's object type, casts it and hands it, along
' with the brep's bounding box, to one Brep* helper. The curve, brep and mesh helpers first reject
' by box with Excludes, then look for intersections. If there are none, a single point of the
' shape decides, since a shape that does not cross the brep's surface lies wholly on one side.
' Planes can only intersect or be outside.
Imports Grasshopper.Kernel
Imports Rhino
Imports Rhino.Geometry

Namespace AnalysisComponents
  Public Class Component_IsShapeInBrep
        Inherits GH_Component

        ''' <summary>
        ''' Values match the output description (0 inside, 1 intersecting, 2 outside). None (-1) is
        ''' what gets written when no helper ran.
        ''' </summary>
        Private Enum Relation
            None = -1
            Inside = 0
            Intersecting = 1
            Outside = 2
        End Enum

        Public Sub New()
            MyBase.New("Shape In Brep", "ShapeIn", _
            "Tests whether a shape is inside a brep",
            "Surface", "Analysis")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Brep", "B", "Closed brep for inside/outside testing", GH_ParamAccess.item)
            pManager.AddGeometryParameter("Shape", "S", "Shape for inside/outside testing", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddIntegerParameter("Relation", "R", _
            "Relationship of shape to brep (0=inside, 1=intersecting, 2=outside)", GH_ParamAccess.item)
        End Sub

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.ShapeInsideBrep_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return Grasshopper.Kernel.GH_Exposure.quinary
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{2BA64356-BE21-4C12-BBD4-CED54F04C8EF}")
            End Get
        End Property

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
            Dim brep As Brep = Nothing
            Dim geo As IGH_GeometricGoo = Nothing

            If Not DA.GetData(0, brep) Then Return
            If Not DA.GetData(1, geo) Then Return

            Dim rc As Relation = Relation.None
            Dim bbox As BoundingBox = brep.GetBoundingBox(False)
            Select Case geo.ObjectType
                Case GH_ObjectType.Point, GH_ObjectType.Vector
                    ' Within this branch, a goo whose type name is GH_Plane goes to the plane
                    ' test; anything else is cast to a point.
                    If geo.GetType().Name.Equals("GH_Plane") Then
                        Dim plane As Plane = Nothing
                        If geo.CastTo(plane) Then
                            rc = BrepPlane(brep, bbox, plane)
                        End If
                    Else
                        Dim pt As Point3d = Point3d.Unset
                        If geo.CastTo(Of Point3d)(pt) Then
                            rc = BrepPoint(brep, bbox, pt)
                        End If
                    End If
                Case GH_ObjectType.Curve
                    Dim crv As Curve = Nothing
                    If geo.CastTo(Of Curve)(crv) Then
                        rc = BrepCurve(brep, bbox, crv)
                    End If
                Case GH_ObjectType.Brep
                    Dim b As Brep = Nothing
                    If geo.CastTo(Of Brep)(b) Then
                        rc = BrepBrep(brep, bbox, b)
                    End If
                Case GH_ObjectType.Mesh
                    Dim m As Mesh = Nothing
                    If geo.CastTo(Of Mesh)(m) Then
                        rc = BrepMesh(brep, bbox, m)
                    End If
            End Select
            ' The enum is written as its integer value, so an unhandled shape type or failed cast
            ' outputs -1.
            DA.SetData(0, rc)
        End Sub
        Private Function BrepPoint(ByVal brep As Brep, ByVal bbox As BoundingBox, ByVal pt As Point3d) As Relation
            ' A point outside the box cannot be inside, so the exact test is skipped. That test is
            ' not strict, so a point on the surface within 0.00001 counts as Inside.
            If Not bbox.Contains(pt) Then Return Relation.Outside
            If brep.IsPointInside(pt, 0.00001, False) Then Return Relation.Inside
            Return Relation.Outside
        End Function
        Private Function BrepPlane(ByVal brep As Brep, ByVal bbox As BoundingBox, ByVal pl As Plane) As Relation
            Dim crvs As Curve() = Nothing
            Dim pts As Point3d() = Nothing
            ' Any intersection curve or point means the plane cuts the brep; otherwise Outside,
            ' because an unbounded plane is never contained.
            Intersect.Intersection.BrepPlane(brep, pl, 0.00001, crvs, pts)
            If crvs IsNot Nothing AndAlso crvs.Length > 0 Then Return Relation.Intersecting
            If pts IsNot Nothing AndAlso pts.Length > 0 Then Return Relation.Intersecting
            Return Relation.Outside
        End Function
        Private Function BrepCurve(ByVal brep As Brep, ByVal bbox As BoundingBox, ByVal crv As Curve) As Relation
            Dim cbox As BoundingBox = crv.GetBoundingBox(True)
            ' The cheap box rejection runs before the costlier curve-brep intersection.
            If Excludes(bbox, cbox) Then Return Relation.Outside
            Dim crvs As Curve() = Nothing
            Dim pts As Point3d() = Nothing
            Intersect.Intersection.CurveBrep(crv, brep, 0.00001, crvs, pts)
            If crvs IsNot Nothing AndAlso crvs.Length > 0 Then Return Relation.Intersecting
            If pts IsNot Nothing AndAlso pts.Length > 0 Then Return Relation.Intersecting
            ' With no crossing, the whole curve is on one side, so its start point decides.
            If brep.IsPointInside(crv.PointAtStart, 0.00001, False) Then Return Relation.Inside
            Return Relation.Outside
        End Function
        Private Function BrepBrep(ByVal brep As Brep, ByVal bbox As BoundingBox, ByVal b2 As Brep) As Relation
            Dim cbox As BoundingBox = b2.GetBoundingBox(True)
            If Excludes(bbox, cbox) Then Return Relation.Outside
            Dim crvs As Curve() = Nothing
            Dim pts As Point3d() = Nothing
            ' This test uses 0.0001, ten times the tolerance of the other intersection and
            ' inclusion tests.
            Intersect.Intersection.BrepBrep(brep, b2, 0.0001, crvs, pts)
            If crvs IsNot Nothing AndAlso crvs.Length > 0 Then Return Relation.Intersecting
            If pts IsNot Nothing AndAlso pts.Length > 0 Then Return Relation.Intersecting
            ' With no intersection, the start point of the first edge stands for the whole brep.
            If brep.IsPointInside(b2.Edges(0).PointAtStart, 0.00001, False) Then Return Relation.Inside
            Return Relation.Outside
        End Function
        Private Function BrepMesh(ByVal brep As Brep, ByVal bbox As BoundingBox, ByVal msh As Mesh) As Relation
            Dim cbox As BoundingBox = msh.GetBoundingBox(True)
            If Excludes(bbox, cbox) Then Return Relation.Outside
            ' The brep is meshed at render quality so the fast mesh-mesh intersection can be used.
            ' The result depends on that mesh approximation.
            Dim meshes As Mesh() = Mesh.CreateFromBrep(brep, MeshingParameters.QualityRenderMesh)
            If meshes Is Nothing Then Return Relation.None 'this probably shouldn't ever happen.

            For Each m As Mesh In meshes
                ' Any intersection line with any piece of the brep mesh is enough to return
                ' Intersecting.
                Dim lines As Line() = Intersect.Intersection.MeshMeshFast(msh, m)
                If lines IsNot Nothing AndAlso lines.Length > 0 Then Return Relation.Intersecting
            Next
            If brep.IsPointInside(msh.Vertices.Point3dAt(0), 0.00001, False) Then Return Relation.Inside
            Return Relation.Outside
        End Function
        ''' <summary>
        ''' Returns True when the boxes are apart along any axis. Boxes that only touch are not
        ''' excluded: with b0 X 0..10, a b1 X of 10..12 overlaps at 10, while 11..12 gives 11 &gt;
        ''' 10 and is excluded.
        ''' </summary>
        Private Function Excludes(ByVal b0 As BoundingBox, ByVal b1 As BoundingBox) As Boolean
            If b1.Max.X < b0.Min.X Then Return True
            If b1.Min.X > b0.Max.X Then Return True

            If b1.Max.Y < b0.Min.Y Then Return True
            If b1.Min.Y > b0.Max.Y Then Return True

            If b1.Max.Z < b0.Min.Z Then Return True
            If b1.Min.Z > b0.Max.Z Then Return True

            Return False
        End Function
    End Class
End Namespace
