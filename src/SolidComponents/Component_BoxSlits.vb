' Cuts slits into thin boxes wherever pairs of them cross, as a Grasshopper component.
' SolveInstance turns each input box into a Slab holding its mid-plane section and half-thickness,
' then tests every pair once. For each crossing pair, Slab.Intersect orients the shared line and
' returns two oppositely facing cut planes, and each slab's ToBrep builds a widened, plane-trimmed
' copy of itself that is stored as a cutter on the other slab. Each plain box is then
' Boolean-differenced with its cutters and written to branch i together with its partners'
' indices, after which all slabs are disposed.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
Public Class Component_BoxSlits
  Inherits GH_Component

  ''' <summary>
  ''' Initializes a new instance of the Component_BoxSlits class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Box Slits", "Slits",
        "Add slits to a collection of intersecting boxes",
        "Intersect", "Shape")
  End Sub

  ''' <summary>
  ''' Provides an Icon for the component.
  ''' </summary>
  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.BoxSlits_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      ' The flags combine into the ribbon placement and visibility that Grasshopper uses for this
      ' component.
      Return GH_Exposure.quarternary Or GH_Exposure.obscure
    End Get
  End Property

  ''' <summary>
  ''' Gets the unique ID for this component. Do not change this ID after release.
  ''' </summary>
  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{2D3B6EF3-5C26-4E2F-BCB3-8FFB9FB0F7C3}")
    End Get
  End Property

  ''' <summary>
  ''' Registers all the input parameters for this component.
  ''' </summary>
  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddBoxParameter("Boxes", "B", "Boxes to intersect", GH_ParamAccess.list)
    ' The gap is added on each side of a cutter's thickness, so a slab 2 thick with gap 0.5 yields
    ' a slit 3 wide.
    pManager.AddNumberParameter("Gap", "G", "Additional gap width", GH_ParamAccess.item, 0.0)
  End Sub

  ''' <summary>
  ''' Registers all the output parameters for this component.
  ''' </summary>
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddBrepParameter("Breps", "B", "Boxes with slits", GH_ParamAccess.tree)
    pManager.AddIntegerParameter("Topology", "T", "Slit topology", GH_ParamAccess.tree)
  End Sub

  ''' <summary>
  ''' This is the method that actually does the work.
  ''' </summary>
  ''' <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    '---------------------------------------------------------------------------
    ' Input

    Dim _boxes As New List(Of Box)
    Dim _width As Double = 0.0
    ' Either input failing to resolve leaves both outputs unset for this iteration.
    If Not DA.GetDataList(0, _boxes) Then Return
    If Not DA.GetData(1, _width) Then Return

    '------------------------------------------------------------------------
    ' Process

    ' Slab instances
    Dim slabs As New List(Of Slab)
    For i As Integer = 0 To _boxes.Count - 1
      Try
        ' The slab's index is its position in the input list, which is what Intersect compares and
        ' what the Topology output reports.
        slabs.Add(New Slab(i, _boxes(i)))
      Catch ex As Exception
        ' A Nothing placeholder keeps slabs(i) aligned with box i, so later indices and output
        ' branches still match the input even when a box is rejected.
        slabs.Add(Nothing)
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
      End Try
    Next

    ' Find intersections
    For i As Integer = 0 To slabs.Count - 2
      ' Starting j at i + 1 visits each unordered pair exactly once, and both slabs receive their
      ' cutter from that single visit.
      For j As Integer = i + 1 To slabs.Count - 1
        Dim slabA As Slab = slabs(i)
        Dim slabB As Slab = slabs(j)
        Dim cutA As Plane
        Dim cutB As Plane
        If slabA IsNot Nothing AndAlso slabB IsNot Nothing AndAlso Slab.Intersect(slabA, slabB, cutA, cutB) Then
          ' Each slab is cut by its partner's shape, trimmed with the partner's own cut plane;
          ' cutB faces the opposite way from cutA, so the two cutters are trimmed with opposite
          ' orientations of the same plane.
          Dim breA As Brep = slabB.ToBrep(_width, cutB)
          Dim breB As Brep = slabA.ToBrep(_width, cutA)
          If breA IsNot Nothing Then slabA.Cutters.Add(breA)
          If breB IsNot Nothing Then slabB.Cutters.Add(breB)
          ' An index is recorded only when its cutter exists, keeping CutterIndices in step with
          ' Cutters.
          If breA IsNot Nothing Then slabA.CutterIndices.Add(j)
          If breB IsNot Nothing Then slabB.CutterIndices.Add(i)
        End If
      Next
    Next

    '------------------------------------------------------------------------
    ' Output

    ' Initialize trees
    Dim output As New GH_Structure(Of GH_Brep)()
    Dim slits As New GH_Structure(Of GH_Integer)()

    ' Prep output paths
    Dim outputPath As GH_Path = DA.ParameterTargetPath(0)
    Dim slitsPath As GH_Path = DA.ParameterTargetPath(1)

    For i As Integer = 0 To slabs.Count - 1

      ' Prep branch paths
      Dim p As GH_Path = outputPath.AppendElement(i)
      Dim t As GH_Path = slitsPath.AppendElement(i)
      ' Branches are created for every index first, so a rejected or failed box still has an empty
      ' branch and branch numbers stay equal to input indices.
      output.EnsurePath(p)
      slits.EnsurePath(t)

      ' Get slab
      Dim sla As Slab = slabs(i)
      If sla Is Nothing Then Continue For
      ' Partner indices are written before cutting, so Topology is filled even when the Boolean
      ' below fails.
      slits.AppendRange(sla.CutterIndices.Select(Function(k) New GH_Integer(k)), t)

      ' Get shape
      Dim shape As Brep = sla.ToBrep(0.0, Plane.Unset)

      ' Do the cuts
      If sla.Cutters.Count > 0 Then
        ' All cutters are subtracted in one call at document tolerance; several resulting pieces
        ' are all appended to the box's branch.
        Dim pieces() As Brep = Brep.CreateBooleanDifference({shape}, sla.Cutters, DocumentTolerance())
        If pieces Is Nothing Then
          ' On failure the branch keeps its partner indices but receives no geometry.
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Slits could not be cut into box " & i)
          Continue For
        End If
        For Each piece In pieces
          output.Append(New GH_Brep(piece), p)
        Next
      Else
        output.Append(New GH_Brep(shape), p)
      End If
    Next
    ' The slabs' surfaces and cutters are not output, so they are released here.
    For Each sla As Slab In slabs
      If sla IsNot Nothing Then sla.Dispose()
    Next

    ' Set outputs
    DA.SetDataTree(0, output)
    DA.SetDataTree(1, slits)
  End Sub

  ''' <summary>
  ''' Describes one input box by its thinnest direction: Section is the mid-plane rectangle spanning
  ''' the two longer sides, and Thickness is half the short side.
  ''' </summary>
  Public Class Slab
    Implements IDisposable

    Public ReadOnly Index As Integer
    Public ReadOnly Shape As Brep
    Public ReadOnly Surface As PlaneSurface
    Public ReadOnly Section As Rectangle3d
    Public ReadOnly Thickness As Double

    Public Sub New(index As Integer, box As Box)

      Me.Index = index
      ' A zero-length side in any direction cannot form a slab, so the constructor throws and
      ' SolveInstance stores Nothing.
      If box.X.IsSingleton Then Throw New ArgumentException("Box is degenerate")
      If box.Y.IsSingleton Then Throw New ArgumentException("Box is degenerate")
      If box.Z.IsSingleton Then Throw New ArgumentException("Box is degenerate")

      ' Use a consistent plane
      box.RepositionBasePlane(box.Center)

      ' Need and ID
      Dim sx As Double = Math.Abs(box.X.Length)
      Dim sy As Double = Math.Abs(box.Y.Length)
      Dim sz As Double = Math.Abs(box.Z.Length)
      ' A side counts as the thin one only if it is under 99% of both others; for sizes 2, 10, 10
      ' the X test passes (2 < 9.9), while 10, 9.95, 20 fails every branch and throws.
      Dim t As Double = 0.99
      If (sx < t * sy) AndAlso (sx < t * sz) Then

        ' PointAt(0.5, 0, 0) is the midpoint in X at the minimum Y and Z, so a rectangle from
        ' there along Y and Z covers the full mid-section.
        Dim plane As New Plane(box.PointAt(0.5, 0, 0), box.Plane.YAxis, box.Plane.ZAxis)
        Me.Shape = box.ToBrep()
        Me.Section = New Rectangle3d(plane, box.Y.Length, box.Z.Length)
        Me.Surface = New PlaneSurface(Me.Section.Plane, Me.Section.X, Me.Section.Y)
        Me.Thickness = 0.5 * sx

      ElseIf (sy < t * sx) AndAlso (sy < t * sz) Then

        Dim plane As New Plane(box.PointAt(0, 0.5, 0), box.Plane.XAxis, box.Plane.ZAxis)
        Me.Shape = box.ToBrep()
        Me.Section = New Rectangle3d(plane, box.X.Length, box.Z.Length)
        Me.Surface = New PlaneSurface(Me.Section.Plane, Me.Section.X, Me.Section.Y)
        Me.Thickness = 0.5 * sy

      ElseIf (sz < t * sx) AndAlso (sz < t * sy) Then

        Dim plane As New Plane(box.PointAt(0, 0, 0.5), box.Plane.XAxis, box.Plane.YAxis)
        Me.Shape = box.ToBrep()
        Me.Section = New Rectangle3d(plane, box.X.Length, box.Y.Length)
        Me.Surface = New PlaneSurface(Me.Section.Plane, Me.Section.X, Me.Section.Y)
        Me.Thickness = 0.5 * sz

      Else
        Throw New ArgumentException("Box must be a clear slab, in that one dimension is clearly shorter than the other two")
      End If
    End Sub

    Public ReadOnly Cutters As New List(Of Brep)
    Public ReadOnly CutterIndices As New List(Of Integer)

    ''' <summary>
    ''' Rebuilt from the section sides and full thickness, this equals the box's space diagonal and
    ''' sizes the trimming plane in ToBrep.
    ''' </summary>
    Public ReadOnly Property Diagonal As Double
      Get
        Dim sx As Double = Me.Section.X.Length
        Dim sy As Double = Me.Section.Y.Length
        Dim sz As Double = Me.Thickness * 2.0
        Return Math.Sqrt(sx * sx + sy * sy + sz * sz)
      End Get
    End Property

    ''' <summary>
    ''' Returns the four section corners pushed back along the section normal, then the same four
    ''' pushed forward, each by half-thickness plus growth; with Thickness 1 and growth 0.5 the
    ''' solid is 3 thick.
    ''' </summary>
    Public Function Corners(growth As Double) As Point3d()
      Dim vt As Vector3d = Me.Section.Plane.ZAxis
      Return New Point3d() {
      Me.Section.Corner(0) - (growth + Me.Thickness) * vt, Me.Section.Corner(1) - (growth + Me.Thickness) * vt, Me.Section.Corner(2) - (growth + Me.Thickness) * vt, Me.Section.Corner(3) - (growth + Me.Thickness) * vt,
      Me.Section.Corner(0) + (growth + Me.Thickness) * vt, Me.Section.Corner(1) + (growth + Me.Thickness) * vt, Me.Section.Corner(2) + (growth + Me.Thickness) * vt, Me.Section.Corner(3) + (growth + Me.Thickness) * vt
    }
    End Function

    ''' <summary>
    ''' Builds the grown box, and when a valid cut plane is given, trims it with that plane and
    ''' returns only the first resulting piece, or Nothing if the Boolean yields none.
    ''' </summary>
    Public Function ToBrep(growth As Double, cut As Plane) As Brep
      Dim box As Brep = Brep.CreateFromBox(Corners(growth))
      If cut.IsValid Then
        ' Twice the diagonal makes the trimming surface wider than the box in every direction, so
        ' it crosses the whole box.
        Dim reach As Double = 2 * Me.Diagonal
        Dim cPlane As New PlaneSurface(cut, New Interval(-reach, reach), New Interval(-reach, reach))
        Dim pieces As Brep() = Brep.CreateBooleanDifference(box, cPlane.ToBrep(), 0.000001)
        ' Only the untrimmed box is released here; the returned piece is a separate Brep owned by
        ' the caller.
        box.Dispose()
        If pieces Is Nothing Then
          Return Nothing
        ElseIf pieces.Length = 0 Then
          Return Nothing
        Else
          Return pieces(0)
        End If
      Else
        Return box
      End If
    End Function

    ''' <summary>
    ''' Returns True with two cut planes when the slabs' mid-sections cross in a way that can be
    ''' slit; cutP and cutQ are always reset to Unset first, so they are Unset on every False
    ''' return.
    ''' </summary>
    Public Shared Function Intersect(slabP As Slab, slabQ As Slab, ByRef cutP As Plane, ByRef cutQ As Plane) As Boolean
      cutP = Plane.Unset
      cutQ = Plane.Unset
      If slabP Is Nothing Then Return False
      If slabQ Is Nothing Then Return False
      If slabP.Surface Is Nothing Then Return False
      If slabQ.Surface Is Nothing Then Return False
      ' Equal indices mean a slab compared with itself.
      If slabP.Index = slabQ.Index Then Return False

      ' Intersect
      Dim tol As Double = 0.000001
      Dim intersectionCurves() As Curve = Nothing
      Dim intersectionPoints() As Point3d = Nothing

      If Not Intersection.SurfaceSurface(slabP.Surface, slabQ.Surface, tol, intersectionCurves, intersectionPoints) Then Return False
      If intersectionCurves Is Nothing Then Return False
      If intersectionCurves.Length = 0 Then Return False

      ' Orient intersection
      Dim pA As Point3d = intersectionCurves(0).PointAtStart
      Dim pB As Point3d = intersectionCurves(0).PointAtEnd
      Dim mid As New Line(pA, pB)
      If mid.Length <= tol Then Return False
      ' Point3d comparison orders by X, then Y, then Z, so the line's direction no longer depends
      ' on how the intersection curve happened to run.
      If pA > pB Then mid.Flip()

      ' Distance checks
      Dim rA As Rectangle3d = slabP.Section
      Dim rB As Rectangle3d = slabQ.Section
      ' ClosestPoint with interior excluded measures the distance to the rectangle's edges, so
      ' each flag tells whether that end lies on that section's boundary.
      Dim fromA As Double = mid.From.DistanceTo(rA.ClosestPoint(mid.From, False))
      Dim fromB As Double = mid.From.DistanceTo(rB.ClosestPoint(mid.From, False))
      Dim toA As Double = mid.To.DistanceTo(rA.ClosestPoint(mid.To, False))
      Dim toB As Double = mid.To.DistanceTo(rB.ClosestPoint(mid.To, False))
      Dim fromAIsClose As Boolean = (fromA <= tol)
      Dim fromBIsClose As Boolean = (fromB <= tol)
      Dim toAIsClose As Boolean = (toA <= tol)
      Dim toBIsClose As Boolean = (toB <= tol)

      ' Extrude out
      If fromAIsClose AndAlso toAIsClose AndAlso fromBIsClose AndAlso toBIsClose Then
        If slabP.Index > slabQ.Index Then mid.Flip()
      ElseIf fromAIsClose AndAlso toAIsClose AndAlso fromBIsClose Then
        mid.Flip()
      ElseIf fromAIsClose AndAlso toAIsClose AndAlso toBIsClose Then

      ElseIf fromBIsClose AndAlso toBIsClose AndAlso fromAIsClose Then

      ElseIf fromBIsClose AndAlso toBIsClose AndAlso toAIsClose Then
        mid.Flip()
      ElseIf fromBIsClose AndAlso toAIsClose Then
        mid.Flip()
      ElseIf fromAIsClose AndAlso toBIsClose Then
      ElseIf fromAIsClose AndAlso toAIsClose Then
        ' The crossing spans all of A while touching B's edge at neither end, so no slit is
        ' produced.
        Return False
      ElseIf fromBIsClose AndAlso toBIsClose Then
        Return False
      End If

      ' Make cut planes
      Dim center As Point3d = mid.PointAt(0.5)
      ' vx lies in A's plane and so is perpendicular to A's normal vz.
      Dim vx As Vector3d = mid.UnitTangent
      Dim vz As Vector3d = rA.Plane.ZAxis
      Dim vy As Vector3d = Vector3d.CrossProduct(vx, vz)
      ' The normal of a plane built from axes vz and vy is vz × (vx × vz), which equals vx, so
      ' cutP faces along the oriented line through its midpoint.
      cutP = New Plane(center, vz, vy)
      cutQ = cutP
      ' Flipping swaps the plane's X and Y axes, reversing its normal, so cutQ faces back along
      ' the line.
      cutQ.Flip()
      Return True
    End Function

#Region "IDisposable"

    Private m_disposed As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
      ' The flag makes repeated calls do nothing after the first.
      If Not m_disposed Then
        m_disposed = True
        ' Releases the section surface and every collected cutter.
        If Me.Surface IsNot Nothing Then Me.Surface.Dispose()
        For Each c In Cutters
          If c IsNot Nothing Then c.Dispose()
        Next
      End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      ' Finalization is suppressed once resources have been released explicitly.
      GC.SuppressFinalize(Me)
    End Sub

#End Region

  End Class

End Class
End Namespace
