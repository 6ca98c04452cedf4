' Stand-in for RhinoCommon (host of Surface Components): the Brep makers built from surfaces: loft, sweeps along one and two
' rails, pipes, patch, edge surface, corner points and the quad sphere. Each builds a spline surface through samples of its
' input (see SurfaceMaking) and hands it to Brep.CreateFromSurface. Ignored: loft rebuild counts and refit tolerances (Loose and Tight
' loft as Normal, Developable as Straight), sweep start and end points (the sweep spans the whole rail) and closed flags,
' frame types, blends, miter types, rebuild and refit settings (frames are rotation-minimizing, sections mitered at rail
' corners), pipe blending and rail fitting
' (radii between the given parameters are interpolated linearly), patch spans, trimming, spacing, flexibility and fixed edges
' (the patch is a Coons fill of the closed boundary curve, else the plane fitted to the input spanning its extents), and the
' tolerances beyond the sampling.
Namespace Rhino.Geometry
  Public Enum SweepFrame
    Freeform = 0
    Roadlike = 1
  End Enum

  Public Enum SweepBlend
    Local = 0
    [Global] = 1
  End Enum

  Public Enum SweepMiter
    None = 0
    Trimmed = 1
    Untrimmed = 2
  End Enum

  Public Enum SweepRebuild
    None = 0
    Rebuild = 1
    Refit = 2
  End Enum

  Public Enum PipeCapMode
    None = 0
    Flat = 1
    Round = 2
  End Enum

  ''' <summary>A point as geometry.</summary>
  Public Class Point
    Inherits GeometryBase
    Public Property Location As Point3d

    Public Sub New(location As Point3d)
      Me.Location = location
    End Sub

    Public Overrides Function Duplicate() As GeometryBase
      Return New Point(Location)
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox(Location, Location)
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim p As Point3d = Location
      p.Transform(xform)
      Location = p
      Return True
    End Function
  End Class

  Partial Public Class Brep
    Private Shared Function AsArray(srf As Surface) As Brep()
      If srf Is Nothing Then Return Nothing
      Dim b As Brep = CreateFromSurface(srf)
      Return If(b Is Nothing, Nothing, {b})
    End Function

    Public Shared Function CreateFromLoft(curves As IEnumerable(Of Curve), start As Point3d, [end] As Point3d, loftType As LoftType, closed As Boolean, angleTolerance As Double) As Brep()
      Return AsArray(Loft.Through(curves.ToList(), start, [end], loftType, closed))
    End Function

    Public Shared Function CreateFromLoftRebuild(curves As IEnumerable(Of Curve), start As Point3d, [end] As Point3d, loftType As LoftType, closed As Boolean, angleTolerance As Double, rebuildPointCount As Integer) As Brep()
      Return AsArray(Loft.Through(curves.ToList(), start, [end], loftType, closed))
    End Function

    Public Shared Function CreateFromLoftRefit(curves As IEnumerable(Of Curve), start As Point3d, [end] As Point3d, loftType As LoftType, closed As Boolean, angleTolerance As Double, refitTolerance As Double) As Brep()
      Return AsArray(Loft.Through(curves.ToList(), start, [end], loftType, closed))
    End Function

    Public Shared Function CreateFromSweep(rail As Curve, shapes As IEnumerable(Of Curve), startPoint As Point3d, endPoint As Point3d, frameType As SweepFrame, roadlikeNormal As Vector3d, closed As Boolean, blendType As SweepBlend, miterType As SweepMiter, tolerance As Double, rebuildType As SweepRebuild, rebuildPointCount As Integer, refitTolerance As Double) As Brep()
      Return AsArray(Sweeping.OneRail(rail, shapes))
    End Function

    Public Shared Function CreateFromSweep(rail1 As Curve, rail2 As Curve, shapes As IEnumerable(Of Curve), start As Point3d, [end] As Point3d, closed As Boolean, tolerance As Double, rebuild As SweepRebuild, rebuildPointCount As Integer, refitTolerance As Double, preserveHeight As Boolean) As Brep()
      Return AsArray(Sweeping.TwoRails(rail1, rail2, shapes, preserveHeight))
    End Function

    Public Shared Function CreatePipe(rail As Curve, radius As Double, localBlending As Boolean, cap As PipeCapMode, fitRail As Boolean, absoluteTolerance As Double, angleToleranceRadians As Double) As Brep()
      Return CreatePipe(rail, {0.0}, {radius}, localBlending, cap, fitRail, absoluteTolerance, angleToleranceRadians)
    End Function

    ''' <summary>A tube of the radii (linear between the normalized rail parameters given, constant beyond), capped flat or round.</summary>
    Public Shared Function CreatePipe(rail As Curve, railRadiiParameters As IEnumerable(Of Double), radii As IEnumerable(Of Double), localBlending As Boolean, cap As PipeCapMode, fitRail As Boolean, absoluteTolerance As Double, angleToleranceRadians As Double) As Brep()
      If rail Is Nothing OrElse Not rail.IsValid Then Return Nothing
      Dim ts As Double() = railRadiiParameters.ToArray(), rs As Double() = radii.ToArray()
      If ts.Length = 0 OrElse ts.Length <> rs.Length OrElse rs.Any(Function(r) Not (r > 0)) Then Return Nothing
      Array.Sort(ts, rs)
      Dim radiusAt As Func(Of Double, Double) =
        Function(t)
          If t <= ts(0) Then Return rs(0)
          For i As Integer = 1 To ts.Length - 1
            If t <= ts(i) Then Return rs(i - 1) + (rs(i) - rs(i - 1)) * (t - ts(i - 1)) / (ts(i) - ts(i - 1))
          Next
          Return rs(rs.Length - 1)
        End Function
      Dim br As List(Of Integer) = Nothing
      Dim s As Double() = SurfaceMaking.RowParams({rail}, br)
      Dim pts As Point3d() = SurfaceMaking.Row(rail, s)
      Dim fr As Plane() = SurfaceMaking.Frames(pts, s.Select(Function(x) SurfaceMaking.TangentAt(rail, x)).ToArray())
      Dim ang As Double() = SplineFit.Uniform(New Interval(0, 2 * Math.PI), 33)
      Dim rows As New List(Of Point3d())
      For i As Integer = 0 To s.Length - 1
        Dim f As Plane = fr(i), r As Double = radiusAt(s(i))
        rows.Add(ang.Select(Function(a) f.PointAt(r * Math.Cos(a), r * Math.Sin(a))).ToArray())
      Next
      SurfaceMaking.MiterRows(rows, rail, s, br)
      ' u is the angle, v the rail parameter (C0 at the rail's kinks).
      Dim tube As NurbsSurface = SurfaceMaking.ThroughRows(rows, ang.Select(Function(a) a / (2 * Math.PI)).ToArray(), Nothing, New Interval(0, 2 * Math.PI), s.Select(Function(x) rail.Domain.ParameterAt(x)).ToArray(), 3, br)
      Dim parts As New List(Of Brep) From {CreateFromSurface(tube)}
      If cap <> PipeCapMode.None AndAlso Not SurfaceMaking.IsClosedCurve(rail) Then
        For Each k As Integer In {0, s.Length - 1}
          Dim f As Plane = fr(k), r As Double = radiusAt(s(k))
          Dim outward As Double = If(k = 0, -1.0, 1.0)
          Dim capSrf As NurbsSurface
          If cap = PipeCapMode.Flat Then
            capSrf = SurfaceMaking.FromFunction(Function(a, q) f.PointAt(q * r * Math.Cos(a), q * r * Math.Sin(a)), New Interval(0, 2 * Math.PI), New Interval(0, 1), 33, 2)
          Else
            capSrf = SurfaceMaking.FromFunction(Function(a, q) f.Origin + r * Math.Cos(q) * (Math.Cos(a) * f.XAxis + Math.Sin(a) * f.YAxis) + outward * r * Math.Sin(q) * f.ZAxis, New Interval(0, 2 * Math.PI), New Interval(0, Math.PI / 2), 33, 17)
          End If
          parts.Add(CreateFromSurface(capSrf))
        Next
        Return JoinBreps(parts, Math.Max(absoluteTolerance, 1.0E-6))
      End If
      Return parts.ToArray()
    End Function

    ''' <summary>The patch as described in the file header.</summary>
    Public Shared Function CreatePatch(geometry As IEnumerable(Of GeometryBase), uSpans As Integer, vSpans As Integer, tolerance As Double) As Brep
      Return AsArray(Patching.Fill(geometry))?.FirstOrDefault()
    End Function

    Public Shared Function CreatePatch(geometry As IEnumerable(Of GeometryBase), startingSurface As Surface, uSpans As Integer, vSpans As Integer, trim As Boolean, tangency As Boolean, pointSpacing As Double, flexibility As Double, surfacePull As Double, fixEdges As Boolean(), tolerance As Double) As Brep
      Return AsArray(Patching.Fill(geometry))?.FirstOrDefault()
    End Function

    ''' <summary>A Coons fill of two to four curves that meet end to end (two curves: ruled between them).</summary>
    Public Shared Function CreateEdgeSurface(curves As IEnumerable(Of Curve)) As Brep
      Return AsArray(Patching.EdgeSurface(curves.Where(Function(c) c IsNot Nothing).ToList()))?.FirstOrDefault()
    End Function

    ''' <summary>The bilinear surface A, B, C with its fourth corner on C (a triangle).</summary>
    Public Shared Function CreateFromCornerPoints(corner1 As Point3d, corner2 As Point3d, corner3 As Point3d, tolerance As Double) As Brep
      If corner1.DistanceTo(corner2) <= tolerance OrElse corner2.DistanceTo(corner3) <= tolerance OrElse corner3.DistanceTo(corner1) <= tolerance Then Return Nothing
      Return CreateFromCornerPoints(corner1, corner2, corner3, corner3, tolerance)
    End Function

    ''' <summary>The bilinear surface with u from A to B and v from A to D.</summary>
    Public Shared Function CreateFromCornerPoints(corner1 As Point3d, corner2 As Point3d, corner3 As Point3d, corner4 As Point3d, tolerance As Double) As Brep
      If corner1.DistanceTo(corner2) <= tolerance OrElse corner1.DistanceTo(corner4) <= tolerance Then Return Nothing
      Return CreateFromSurface(NurbsSurface.CreateFromPoints({corner1, corner4, corner2, corner3}, 2, 2, 1, 1))
    End Function

    ''' <summary>Six faces, the sides of the sphere's cube pushed out onto the sphere, joined into a solid.</summary>
    Public Shared Function CreateQuadSphere(sphere As Sphere) As Brep
      If Not sphere.IsValid Then Return Nothing
      Dim pl As Plane = sphere.EquatorialPlane
      Dim faces As New List(Of Brep)
      Dim axes As Vector3d() = {pl.XAxis, pl.YAxis, pl.ZAxis}
      For Each sign As Integer In {1, -1}
        For k As Integer = 0 To 2
          Dim n As Vector3d = sign * axes(k), a As Vector3d = axes((k + 1) Mod 3), b As Vector3d = sign * axes((k + 2) Mod 3)
          Dim f = Function(x As Double, y As Double)
                    Dim d As Vector3d = n + x * a + y * b
                    d.Unitize()
                    Return pl.Origin + sphere.Radius * d
                  End Function
          faces.Add(CreateFromSurface(SurfaceMaking.FromFunction(f, New Interval(-1, 1), New Interval(-1, 1), 17, 17)))
        Next
      Next
      Dim joined As Brep() = JoinBreps(faces, 1.0E-6 * sphere.Radius)
      Return If(joined Is Nothing OrElse joined.Length = 0, Nothing, joined(0))
    End Function
  End Class

  ''' <summary>The sweep helpers behind CreateFromSweep, with the fallbacks that the components try.</summary>
  Public Class SweepOneRail
    Public Property ClosedSweep As Boolean
    Public Property SweepTolerance As Double
    Public Property AngleToleranceRadians As Double
    Public Property MiterType As Integer

    Public Function PerformSweep(rail As Curve, crossSections As IEnumerable(Of Curve)) As Brep()
      Dim b As Brep = Brep.CreateFromSurface(Sweeping.OneRail(rail, crossSections))
      Return If(b Is Nothing, Nothing, {b})
    End Function

    Public Function PerformSweepRefit(rail As Curve, crossSections As IEnumerable(Of Curve), refitTolerance As Double) As Brep()
      Return PerformSweep(rail, crossSections)
    End Function

    Public Function PerformSweepRebuild(rail As Curve, crossSections As IEnumerable(Of Curve), rebuildCount As Integer) As Brep()
      Return PerformSweep(rail, crossSections)
    End Function
  End Class

  Public Class SweepTwoRail
    Public Property ClosedSweep As Boolean
    Public Property SweepTolerance As Double
    Public Property AngleToleranceRadians As Double
    Public Property MaintainHeight As Boolean

    Public Function PerformSweep(rail1 As Curve, rail2 As Curve, crossSections As IEnumerable(Of Curve)) As Brep()
      Dim s As NurbsSurface = Sweeping.TwoRails(rail1, rail2, crossSections, MaintainHeight)
      If s Is Nothing Then Return Nothing
      Return {Brep.CreateFromSurface(s)}
    End Function

    Public Function PerformSweepRebuild(rail1 As Curve, rail2 As Curve, crossSections As IEnumerable(Of Curve), rebuildCount As Integer) As Brep()
      Return PerformSweep(rail1, rail2, crossSections)
    End Function

    Public Function PerformSweepRefit(rail1 As Curve, rail2 As Curve, crossSections As IEnumerable(Of Curve), refitTolerance As Double) As Brep()
      Return PerformSweep(rail1, rail2, crossSections)
    End Function
  End Class

  Friend Module Sweeping
    ''' <summary>
    ''' Each section is tied to the rail station nearest its centre and kept in that station's rotation-minimizing frame
    ''' (at a corner, turned onto the leg the section is drawn square to: SurfaceMaking.SectionFrame); at every station the
    ''' neighbouring sections' placements are blended by rail parameter. u runs along the sections, v along the rail.
    ''' </summary>
    Function OneRail(rail As Curve, shapes As IEnumerable(Of Curve)) As NurbsSurface
      If rail Is Nothing OrElse shapes Is Nothing Then Return Nothing
      Dim secs As List(Of Curve) = shapes.Where(Function(c) c IsNot Nothing).ToList()
      If secs.Count = 0 Then Return Nothing
      Dim bt As List(Of Integer) = Nothing, bs As List(Of Integer) = Nothing
      Dim t As Double() = SurfaceMaking.RowParams({rail}, bt), s As Double() = SurfaceMaking.RowParams(secs, bs)
      Dim pts As Point3d() = SurfaceMaking.Row(rail, t)
      Dim fr As Plane() = SurfaceMaking.Frames(pts, t.Select(Function(x) SurfaceMaking.TangentAt(rail, x)).ToArray())
      Dim placed = secs.Select(Function(c)
                                 Dim row As Point3d() = SurfaceMaking.Row(c, s)
                                 Dim centre As Point3d = New BoundingBox(row).Center
                                 Dim st As Integer = Enumerable.Range(0, pts.Length).OrderBy(Function(i) pts(i).DistanceTo(centre)).First()
                                 Dim f As Plane = SurfaceMaking.SectionFrame(fr, rail, t, bt, st, row)
                                 Return New With {.Station = st, .Local = row.Select(Function(p) New Vector3d((p - f.Origin) * f.XAxis, (p - f.Origin) * f.YAxis, (p - f.Origin) * f.ZAxis)).ToArray()}
                               End Function).OrderBy(Function(x) x.Station).ToList()
      Dim rows As New List(Of Point3d())
      For i As Integer = 0 To pts.Length - 1
        Dim k As Integer = 0
        While k < placed.Count - 1 AndAlso placed(k + 1).Station <= i : k += 1 : End While
        Dim a = placed(k), b = placed(Math.Min(k + 1, placed.Count - 1))
        Dim w As Double = If(b.Station > a.Station AndAlso i > a.Station, (t(i) - t(a.Station)) / (t(b.Station) - t(a.Station)), 0.0)
        Dim f As Plane = fr(i)
        rows.Add(Enumerable.Range(0, s.Length).Select(Function(j)
                                                         Dim l As Vector3d = (1 - w) * a.Local(j) + w * b.Local(j)
                                                         Return f.PointAt(l.X, l.Y, l.Z)
                                                       End Function).ToArray())
      Next
      SurfaceMaking.MiterRows(rows, rail, t, bt)
      Return SurfaceMaking.ThroughRows(rows, s, bs, secs(0).Domain, t.Select(Function(x) rail.Domain.ParameterAt(x)).ToArray(), 3, bt)
    End Function

    ''' <summary>
    ''' At each station the frame has X from rail 1 to rail 2 and Z along the rails' mean tangent. Each section is tied to
    ''' the station whose rail points best match its ends, kept in that frame scaled to the rails' distance (the height not
    ''' scaled when maintainHeight), and neighbouring sections are blended by station. u runs along the sections, v along
    ''' the rails.
    ''' </summary>
    Function TwoRails(rail1 As Curve, rail2 As Curve, shapes As IEnumerable(Of Curve), maintainHeight As Boolean) As NurbsSurface
      If rail1 Is Nothing OrElse rail2 Is Nothing OrElse shapes Is Nothing Then Return Nothing
      Dim secs As List(Of Curve) = shapes.Where(Function(c) c IsNot Nothing).ToList()
      If secs.Count = 0 Then Return Nothing
      Dim bt As List(Of Integer) = Nothing, bs As List(Of Integer) = Nothing
      Dim t As Double() = SurfaceMaking.RowParams({rail1, rail2}, bt), s As Double() = SurfaceMaking.RowParams(secs, bs)
      Dim n As Integer = t.Length
      Dim fr(n - 1) As Plane, wid(n - 1) As Double
      For i As Integer = 0 To n - 1
        Dim a As Point3d = SurfaceMaking.At(rail1, t(i)), b As Point3d = SurfaceMaking.At(rail2, t(i))
        Dim x As Vector3d = b - a
        wid(i) = x.Length
        Dim z As Vector3d = SurfaceMaking.TangentAt(rail1, t(i)) + SurfaceMaking.TangentAt(rail2, t(i))
        fr(i) = New Plane(a, x, Vector3d.CrossProduct(z, x))
        If wid(i) = 0 OrElse Not fr(i).IsValid Then Return Nothing
      Next
      Dim placed = secs.Select(Function(c)
                                 Dim row As Point3d() = SurfaceMaking.Row(c, s)
                                 Dim st As Integer = Enumerable.Range(0, n).OrderBy(Function(i) fr(i).Origin.DistanceTo(row(0)) + (fr(i).Origin + wid(i) * fr(i).XAxis).DistanceTo(row(row.Length - 1))).First()
                                 Dim f As Plane = fr(st), k As Double = wid(st)
                                 Return New With {.Station = st, .Local = row.Select(Function(p) New Vector3d((p - f.Origin) * f.XAxis / k, (p - f.Origin) * f.YAxis / k, (p - f.Origin) * f.ZAxis / k)).ToArray(), .Width = k}
                               End Function).OrderBy(Function(x) x.Station).ToList()
      Dim rows As New List(Of Point3d())
      For i As Integer = 0 To n - 1
        Dim k As Integer = 0
        While k < placed.Count - 1 AndAlso placed(k + 1).Station <= i : k += 1 : End While
        Dim a = placed(k), b = placed(Math.Min(k + 1, placed.Count - 1))
        Dim w As Double = If(b.Station > a.Station AndAlso i > a.Station, (t(i) - t(a.Station)) / (t(b.Station) - t(a.Station)), 0.0)
        Dim f As Plane = fr(i), sx As Double = wid(i)
        Dim sy As Double = If(maintainHeight, (1 - w) * a.Width + w * b.Width, sx)
        rows.Add(Enumerable.Range(0, s.Length).Select(Function(j)
                                                         Dim l As Vector3d = (1 - w) * a.Local(j) + w * b.Local(j)
                                                         Return f.PointAt(sx * l.X, sy * l.Y, sy * l.Z)
                                                       End Function).ToArray())
      Next
      Return SurfaceMaking.ThroughRows(rows, s, bs, secs(0).Domain, t.Select(Function(x) rail1.Domain.ParameterAt(x)).ToArray(), 3, bt)
    End Function
  End Module

  Friend Module Patching
    ''' <summary>Coons patch: S = (1-v) A(u) + v C(u) + (1-u) D(v) + u B(v) - bilinear(corners), sides given as functions of 0..1.</summary>
    Function Coons(bottom As Func(Of Double, Point3d), top As Func(Of Double, Point3d), left As Func(Of Double, Point3d), right As Func(Of Double, Point3d)) As NurbsSurface
      Dim p00 As Point3d = bottom(0), p10 As Point3d = bottom(1), p01 As Point3d = top(0), p11 As Point3d = top(1)
      Return SurfaceMaking.FromFunction(Function(u, v)
                                          Dim o As Point3d = Point3d.Origin
                                          Dim r As Vector3d = (1 - v) * (bottom(u) - o) + v * (top(u) - o) + (1 - u) * (left(v) - o) + u * (right(v) - o) -
                                            ((1 - u) * (1 - v) * (p00 - o) + u * (1 - v) * (p10 - o) + (1 - u) * v * (p01 - o) + u * v * (p11 - o))
                                          Return o + r
                                        End Function, New Interval(0, 1), New Interval(0, 1))
    End Function

    Private Function Side(c As Curve, reversed As Boolean) As Func(Of Double, Point3d)
      Return Function(x) SurfaceMaking.At(c, If(reversed, 1 - x, x))
    End Function

    Function EdgeSurface(curves As List(Of Curve)) As NurbsSurface
      If curves.Count < 2 OrElse curves.Count > 4 Then Return Nothing
      Dim a As Curve = curves(0)
      Dim a0 As Point3d = SurfaceMaking.At(a, 0), a1 As Point3d = SurfaceMaking.At(a, 1)
      If curves.Count = 2 Then
        Dim b As Curve = curves(1)
        Dim flip As Boolean = SurfaceMaking.At(b, 0).DistanceTo(a0) > SurfaceMaking.At(b, 1).DistanceTo(a0)
        Dim opp = Side(b, flip)
        Return Coons(Side(a, False), opp, Function(v) a0 + v * (opp(0) - a0), Function(v) a1 + v * (opp(1) - a1))
      End If
      ' Sides: the curves touching A's start and end (oriented away from A); the top: the fourth curve, or A's far corner.
      Dim rest As List(Of Curve) = curves.Skip(1).ToList()
      Dim near = Function(c As Curve, p As Point3d) Math.Min(SurfaceMaking.At(c, 0).DistanceTo(p), SurfaceMaking.At(c, 1).DistanceTo(p))
      Dim left As Curve = rest.OrderBy(Function(c) near(c, a0)).First()
      rest.Remove(left)
      Dim right As Curve = rest.OrderBy(Function(c) near(c, a1)).First()
      rest.Remove(right)
      Dim l = Side(left, SurfaceMaking.At(left, 1).DistanceTo(a0) < SurfaceMaking.At(left, 0).DistanceTo(a0))
      Dim r = Side(right, SurfaceMaking.At(right, 1).DistanceTo(a1) < SurfaceMaking.At(right, 0).DistanceTo(a1))
      Dim top As Func(Of Double, Point3d)
      If rest.Count = 1 Then
        top = Side(rest(0), SurfaceMaking.At(rest(0), 0).DistanceTo(l(1)) > SurfaceMaking.At(rest(0), 1).DistanceTo(l(1)))
      Else
        Dim apex As Point3d = l(1)
        top = Function(x) apex
      End If
      Return Coons(Side(a, False), top, l, r)
    End Function

    ''' <summary>See the file header of BrepMakers.</summary>
    Function Fill(geometry As IEnumerable(Of GeometryBase)) As NurbsSurface
      Dim curves As List(Of Curve) = geometry.OfType(Of Curve)().ToList()
      Dim boundary As Curve = curves.FirstOrDefault(Function(c) SurfaceMaking.IsClosedCurve(c))
      If boundary IsNot Nothing Then
        Return Coons(Function(x) SurfaceMaking.At(boundary, 0.25 * x), Function(x) SurfaceMaking.At(boundary, 0.75 - 0.25 * x),
                     Function(x) SurfaceMaking.At(boundary, 1 - 0.25 * x), Function(x) SurfaceMaking.At(boundary, 0.25 + 0.25 * x))
      End If
      Dim pts As New List(Of Point3d)
      For Each g As GeometryBase In geometry
        If TypeOf g Is Point Then pts.Add(DirectCast(g, Point).Location)
        If TypeOf g Is Curve Then pts.AddRange(SurfaceMaking.Row(DirectCast(g, Curve), SplineFit.Uniform(New Interval(0, 1), 33)))
      Next
      Dim pl As Plane, dev As Double
      If pts.Count < 3 OrElse Plane.FitPlaneToPoints(pts, pl, dev) <> PlaneFitResult.Success Then Return Nothing
      Dim xs As List(Of Double) = pts.Select(Function(p) (p - pl.Origin) * pl.XAxis).ToList(), ys As List(Of Double) = pts.Select(Function(p) (p - pl.Origin) * pl.YAxis).ToList()
      If xs.Max() - xs.Min() <= 0 OrElse ys.Max() - ys.Min() <= 0 Then Return Nothing
      Return New PlaneSurface(pl, New Interval(xs.Min(), xs.Max()), New Interval(ys.Min(), ys.Max())).ToNurbsSurface()
    End Function
  End Module
End Namespace
