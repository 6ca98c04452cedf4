' Tests one geometry against a list of obstacles and returns the index of the first obstacle it
' touches, using the document tolerance. SolveInstance reads the inputs, calls the shared Collide
' and turns its collected messages into warnings. Collide validates its inputs and sorts the
' collider and each obstacle into a coarse category by the runtime type's GUID. It then picks one
' of the private Collide overloads by category pair, and the first matching branch wins. Mixed
' brep and mesh pairs are both converted to meshes. The many-to-many component also calls Collide
' and relies on null obstacles being skipped, so that indices match list positions.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports Rhino.Geometry.Intersect.Intersection

Namespace AnalysisComponents
Public Class Component_CollisionOneToMany
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Collision One|Many", "ColOM", "Test for one|many collision between objects", "Intersect", "Physical")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.CollisionOneMany_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.quarternary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{BB6C6501-0500-4678-859B-B838348981D1}")
        End Get
    End Property

#Region " IO "

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGeometryParameter("Collider", "C", "Object for collision", GH_ParamAccess.item)
        pManager.AddGeometryParameter("Obstacles", "O", "Obstacles for collision", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddBooleanParameter("Collision", "C", "True if objects collides with any of the obstacles", GH_ParamAccess.item)
        pManager.AddIntegerParameter("Index", "I", "Index of first obstacle that collides with the object", GH_ParamAccess.item)
    End Sub

#End Region

#Region " SOLVER "

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim collider As IGH_GeometricGoo = Nothing
        Dim obstacles As New List(Of IGH_GeometricGoo)

        If DA.GetData(0, collider) = False Then
            Return
        End If
        If DA.GetDataList(1, obstacles) = False Then
            Return
        End If

        Dim mess As New List(Of String)
        ' rep is -1 both when nothing collides and when input is invalid, so both cases give False
        ' and -1 on the outputs.
        Dim rep As Integer = Collide(collider, obstacles, mess)
        For Each s As String In mess
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, s)
        Next

        DA.SetData(0, rep >= 0)
        DA.SetData(1, rep)
        Return
    End Sub

    ''' <summary>
    ''' Scans obstacles in list order and returns the index of the first hit, or -1. messages is
    ''' ByRef and is created when Nothing, so a caller passing Nothing still receives the list.
    ''' Unhandled-type messages are added only once per distinct text.
    ''' </summary>
    Public Shared Function Collide(collider As IGH_GeometricGoo, obstacles As List(Of IGH_GeometricGoo), ByRef messages As List(Of String)) As Integer
        If messages Is Nothing Then
            messages = New List(Of String)
        End If
        If collider Is Nothing Then
            messages.Add("Collider is not defined")
            Return -1
        End If
        If obstacles Is Nothing OrElse obstacles.Count = 0 Then
            messages.Add("Obstacles are not defined")
            Return -1
        End If
        ' At least one non-null obstacle is required. A list holding only Nothing gets the same
        ' message as an empty list, and the GoTo skips that message when a defined obstacle
        ' exists.
        For Each obst As IGH_GeometricGoo In obstacles
            If obst IsNot Nothing Then
                GoTo defined
            End If
        Next
        messages.Add("Obstacles are not defined")
        Return -1
defined:
        ' This single tolerance serves both as the strict distance threshold and as the
        ' intersection tolerance in every pairwise test below.
        Dim tol As Double = DocumentTolerance()

        Dim colType As Type = Type.None
        ' The category comes from the .NET Type GUID compared with GH_TypeLib ids. Arcs, circles
        ' and curves become Curve. Boxes, surfaces, extrusions, breps and SubDs become Brep. Any
        ' other collider type ends the whole call with -1.
        Select Case collider.GetType.GUID
            Case GH_TypeLib.id_gh_point
                colType = Type.Point
            Case GH_TypeLib.id_gh_line
                colType = Type.Line
            Case GH_TypeLib.id_gh_arc, GH_TypeLib.id_gh_circle, GH_TypeLib.id_gh_curve
                colType = Type.Curve
            Case GH_TypeLib.id_gh_box, GH_TypeLib.id_gh_surface, GH_TypeLib.id_gh_extrusion, GH_TypeLib.id_gh_brep, GH_TypeLib.id_gh_subd
                colType = Type.Brep
            Case GH_TypeLib.id_gh_mesh
                colType = Type.Mesh
            Case Else
                messages.Add(String.Format("Collider is of an unhandled type [{0}]", collider.TypeName))
                Return -1
        End Select

        For i As Integer = 0 To obstacles.Count - 1
            Dim o As IGH_Goo = obstacles(i)
            If o IsNot Nothing Then
                Dim oType As Type = Type.None
                Select Case o.GetType.GUID
                    Case GH_TypeLib.id_gh_point
                        oType = Type.Point
                    Case GH_TypeLib.id_gh_line
                        oType = Type.Line
                    Case GH_TypeLib.id_gh_arc, GH_TypeLib.id_gh_circle, GH_TypeLib.id_gh_curve
                        oType = Type.Curve
                    Case GH_TypeLib.id_gh_box, GH_TypeLib.id_gh_surface, GH_TypeLib.id_gh_extrusion, GH_TypeLib.id_gh_brep, GH_TypeLib.id_gh_subd
                        oType = Type.Brep
                    Case GH_TypeLib.id_gh_mesh
                        oType = Type.Mesh
                    ' An unhandled obstacle type does not stop the scan; that obstacle is skipped
                    ' and its type name is reported once.
                    Case Else
                        Dim m As String = String.Format("Obstacle is of an unhandled type [{0}]", o.TypeName)
                        If messages.Contains(m) = False Then
                            messages.Add(m)
                        End If
                        Continue For
                End Select

                ' Branch order matters: Line-Line is caught before the combined Line/Curve branch,
                ' so two lines use the segment closest-point test rather than general curve
                ' intersection.
                If colType = Type.Point And oType = Type.Point Then
                    'Collide Point-Point
                    Dim A, B As Point3d
                    GH_Convert.ToPoint3d(collider, A, GH_Conversion.Both)
                    GH_Convert.ToPoint3d(o, B, GH_Conversion.Both)
                    ' Points collide only when strictly closer than tol.
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Point And oType = Type.Line Then
                    'Collide Point-Line
                    Dim A As Point3d
                    GH_Convert.ToPoint3d(collider, A, GH_Conversion.Both)
                    Dim B As Line
                    GH_Convert.ToLine(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Line And oType = Type.Point Then
                    'Collide Line-Point
                    Dim A As Line
                    GH_Convert.ToLine(collider, A, GH_Conversion.Both)
                    Dim B As Point3d
                    GH_Convert.ToPoint3d(o, B, GH_Conversion.Both)
                    ' Mirrored pairs swap the arguments, so the point-first overload handles both
                    ' directions with the same result.
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf colType = Type.Point And oType = Type.Curve Then
                    'Collide Point-Curve
                    Dim B As Curve = Nothing
                    Dim A As Point3d
                    GH_Convert.ToPoint3d(collider, A, GH_Conversion.Both)
                    GH_Convert.ToCurve(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Curve And oType = Type.Point Then
                    'Collide Curve-Point
                    Dim A As Curve = Nothing
                    Dim B As Point3d
                    GH_Convert.ToCurve(collider, A, GH_Conversion.Both)
                    GH_Convert.ToPoint3d(o, B, GH_Conversion.Both)
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf colType = Type.Point And oType = Type.Brep Then
                    'Collide Point-Brep
                    Dim B As Brep = Nothing
                    Dim A As Point3d
                    GH_Convert.ToPoint3d(collider, A, GH_Conversion.Both)
                    GH_Convert.ToBrep(o, B, GH_Conversion.Both)
                    ' Solid breps count interior points as colliding; open breps use distance to
                    ' the surface.
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Brep And oType = Type.Point Then
                    'Collide Brep-Point
                    Dim A As Brep = Nothing
                    Dim B As Point3d
                    GH_Convert.ToBrep(collider, A, GH_Conversion.Both)
                    GH_Convert.ToPoint3d(o, B, GH_Conversion.Both)
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf colType = Type.Point And oType = Type.Mesh Then
                    'Collide Point-Mesh
                    Dim B As Mesh = Nothing
                    Dim A As Point3d
                    GH_Convert.ToPoint3d(collider, A, GH_Conversion.Both)
                    GH_Convert.ToMesh(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Mesh And oType = Type.Point Then
                    'Collide Mesh-Point
                    Dim A As Mesh = Nothing
                    Dim B As Point3d
                    GH_Convert.ToMesh(collider, A, GH_Conversion.Both)
                    GH_Convert.ToPoint3d(o, B, GH_Conversion.Both)
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf colType = Type.Line And oType = Type.Line Then
                    'Collide A-B
                    Dim A, B As Line
                    GH_Convert.ToLine(collider, A, GH_Conversion.Both)
                    GH_Convert.ToLine(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If

                ElseIf (colType = Type.Line Or colType = Type.Curve) And (oType = Type.Line Or oType = Type.Curve) Then
                    'Collide A-B
                    Dim A As Curve = Nothing
                    Dim B As Curve = Nothing
                    GH_Convert.ToCurve(collider, A, GH_Conversion.Both)
                    GH_Convert.ToCurve(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If

                ElseIf (colType = Type.Line Or colType = Type.Curve) And oType = Type.Brep Then
                    'Collide A-B
                    Dim A As Curve = Nothing
                    Dim B As Brep = Nothing
                    GH_Convert.ToCurve(collider, A, GH_Conversion.Both)
                    GH_Convert.ToBrep(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Brep And (oType = Type.Line Or oType = Type.Curve) Then
                    'Collide A-B
                    Dim A As Brep = Nothing
                    Dim B As Curve = Nothing
                    GH_Convert.ToBrep(collider, A, GH_Conversion.Both)
                    GH_Convert.ToCurve(o, B, GH_Conversion.Both)
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf colType = Type.Brep And oType = Type.Brep Then
                    'Collide A-B
                    Dim A As Brep = Nothing, B As Brep = Nothing
                    GH_Convert.ToBrep(collider, A, GH_Conversion.Both)
                    GH_Convert.ToBrep(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If

                ElseIf (colType = Type.Line Or colType = Type.Curve) And oType = Type.Mesh Then
                    'Collide A-B
                    Dim A As Curve = Nothing
                    Dim B As Mesh = Nothing
                    GH_Convert.ToCurve(collider, A, GH_Conversion.Both)
                    GH_Convert.ToMesh(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If
                ElseIf colType = Type.Mesh And (oType = Type.Line Or oType = Type.Curve) Then
                    'Collide A-B
                    Dim A As Mesh = Nothing
                    Dim B As Curve = Nothing
                    GH_Convert.ToMesh(collider, A, GH_Conversion.Both)
                    GH_Convert.ToCurve(o, B, GH_Conversion.Both)
                    If Collide(B, A, tol) Then
                        Return i
                    End If

                ElseIf (colType = Type.Brep Or colType = Type.Mesh) And (oType = Type.Brep Or oType = Type.Mesh) Then
                    'Collide A-B
                    Dim A As Mesh = Nothing, B As Mesh = Nothing
                    GH_Convert.ToMesh(collider, A, GH_Conversion.Both)
                    GH_Convert.ToMesh(o, B, GH_Conversion.Both)
                    If Collide(A, B, tol) Then
                        Return i
                    End If

                Else
                    Dim message As String = String.Format("Collision not defined between {0} and {1}", collider.TypeName, o.TypeName)
                    If messages.Contains(message) = False Then
                        messages.Add(message)
                    End If
                End If
            End If
        Next
        ' No obstacle collided.
        Return -1
    End Function
    ''' <summary>
    ''' Coarse geometry categories used to choose a pairwise test. Inside this class the name Type
    ''' refers to this enum, not System.Type. None is only the starting value, because unmatched
    ''' types return or are skipped first.
    ''' </summary>
    Private Enum Type
        None
        Point
        Line
        Curve
        Brep
        Mesh
    End Enum
#End Region

#Region " COLLIDE "


    ''' <summary>
    ''' The comparison is strict: with tol 0.01, points exactly 0.01 apart do not collide.
    ''' </summary>
    Private Shared Function Collide(A As Point3d, B As Point3d, tol As Double) As Boolean
        Return A.DistanceTo(B) < tol
    End Function
    Private Shared Function Collide(A As Point3d, B As Line, tol As Double) As Boolean
        ' Passing True limits the distance to the finite segment, so a point beyond an end is
        ' measured to that endpoint.
        Return B.DistanceTo(A, True) < tol
    End Function
    ''' <summary>
    ''' LineLine with finite segments gives the parameters of the closest points. The lines collide
    ''' when those two points are strictly within tol.
    ''' </summary>
    Private Shared Function Collide(A As Line, B As Line, tol As Double) As Boolean
        Dim tA, tB As Double
        If LineLine(A, B, tA, tB, tol, True) = False Then
            Return False
        End If
        Return Collide(A.PointAt(tA), B.PointAt(tB), tol)
    End Function

    ''' <summary>
    ''' Finds the curve's closest point and applies the point-point distance test to it.
    ''' </summary>
    Private Shared Function Collide(A As Point3d, B As Curve, tol As Double) As Boolean
        Dim tB As Double
        If B.ClosestPoint(A, tB) = False Then
            Return False
        End If
        Return Collide(A, B.PointAt(tB), tol)
    End Function
    Private Shared Function Collide(A As Point3d, B As Surface, tol As Double) As Boolean
        If B.IsClosed(0) AndAlso B.IsClosed(1) Then
            Return Collide(A, B.ToBrep, tol)
        End If
        Dim uB, vB As Double
        If B.ClosestPoint(A, uB, vB) = False Then
            Return False
        End If
        Return Collide(A, B.PointAt(uB, vB), tol)
    End Function
    ''' <summary>
    ''' For a solid, IsPointInside with strictlyIn False also accepts points within tol of the
    ''' boundary. For an open brep, only the distance to the closest point decides.
    ''' </summary>
    Private Shared Function Collide(A As Point3d, B As Brep, tol As Double) As Boolean
        If B.IsSolid Then
            Return B.IsPointInside(A, tol, False)
        End If
        Dim cP As Point3d = B.ClosestPoint(A)
        Return Collide(A, cP, tol)
    End Function
    ''' <summary>
    ''' The mesh test follows the brep rule, using the mesh's closedness in place of brep solidity.
    ''' </summary>
    Private Shared Function Collide(A As Point3d, B As Mesh, tol As Double) As Boolean
        If B.IsClosed Then
            Return B.IsPointInside(A, tol, False)
        End If
        Dim cP As Point3d = B.ClosestPoint(A)
        Return Collide(A, cP, tol)
    End Function


    ''' <summary>
    ''' Any intersection event counts, whether a point crossing or an overlap, with tol as both
    ''' intersection and overlap tolerance.
    ''' </summary>
    Private Shared Function Collide(A As Curve, B As Curve, tol As Double) As Boolean
        Dim cX As CurveIntersections = CurveCurve(A, B, tol, tol)
        If cX Is Nothing Then
            Return False
        End If
        If cX.Count = 0 Then
            Return False
        End If
        Return True
    End Function
    Private Shared Function Collide(A As Curve, B As Brep, tol As Double) As Boolean
        Dim cX_Curves As Curve() = Nothing
        Dim cX_Points As Point3d() = Nothing
        ' If the intersection call reports failure, the pair is treated as not colliding, and the
        ' containment check below is not reached.
        If CurveBrep(A, B, tol, cX_Curves, cX_Points) = False Then
            Return False
        End If
        If cX_Curves IsNot Nothing Then
            If cX_Curves.Length > 0 Then
                Return True
            End If
        End If
        If cX_Points IsNot Nothing Then
            If cX_Points.Length > 0 Then
                Return True
            End If
        End If
        ' Without a crossing, a curve can still lie wholly inside a solid, and then its start
        ' point decides for all of it.
        If B.IsSolid AndAlso B.IsPointInside(A.PointAtStart, tol, False) Then
            Return True
        End If
        Return False
    End Function
    Private Shared Function Collide(A As Curve, B As Mesh, tol As Double) As Boolean
        ' The curve is approximated by a polyline whose deviation is bounded by tol, and the zeros
        ' leave the other limits unset. Crossings are therefore judged on this approximation.
        Dim A_pol As PolylineCurve = A.ToPolyline(0, 0, Math.PI, 0.0, 0.0, tol, 0.0, 0.0, True)
        Dim X_indices As Integer() = Nothing
        ' MeshPolyline returns the crossing points, and any single point counts as a collision.
        Dim X_points As Point3d() = MeshPolyline(B, A_pol, X_indices)
        If X_points IsNot Nothing AndAlso X_points.Length > 0 Then
            Return True
        End If
        ' Same containment check as for breps, using the curve's start point.
        If B.IsClosed AndAlso B.IsPointInside(A.PointAtStart, tol, False) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Collision means either intersection curves or points between the breps, or one brep lying
    ''' inside a solid other. Edges(0) assumes each brep has at least one edge.
    ''' </summary>
    Private Shared Function Collide(A As Brep, B As Brep, tol As Double) As Boolean
        Dim cX_Curves As Curve() = Nothing
        Dim cX_Points As Point3d() = Nothing
        If BrepBrep(A, B, tol, cX_Curves, cX_Points) = False Then
            Return False
        End If
        If cX_Curves IsNot Nothing Then
            If cX_Curves.Length > 0 Then
                Return True
            End If
        End If
        If cX_Points IsNot Nothing Then
            If cX_Points.Length > 0 Then
                Return True
            End If
        End If
        ' With no crossing found, one brep is either wholly inside the other or wholly outside it.
        ' A single point taken from the other brep therefore decides containment, and both
        ' directions are checked.
        If A.IsSolid AndAlso A.IsPointInside(B.Edges(0).PointAtStart, tol, False) Then
            Return True
        End If
        If B.IsSolid AndAlso B.IsPointInside(A.Edges(0).PointAtStart, tol, False) Then
            Return True
        End If
        Return False
    End Function
    Private Shared Function Collide(A As Mesh, B As Mesh, tol As Double) As Boolean
        ' MeshMeshFast returns intersection segments, and any segment means the meshes cross.
        Dim X_lines As Line() = MeshMeshFast(A, B)
        If X_lines IsNot Nothing AndAlso X_lines.Length > 0 Then
            Return True
        End If
        ' Without crossings, containment is decided by the first vertex of the other mesh, checked
        ' both ways against whichever mesh is closed.
        If A.IsClosed AndAlso A.IsPointInside(B.Vertices.Point3dAt(0), tol, False) Then
            Return True
        End If
        If B.IsClosed AndAlso B.IsPointInside(A.Vertices.Point3dAt(0), tol, False) Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
End Namespace
