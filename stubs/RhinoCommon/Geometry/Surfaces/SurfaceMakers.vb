' Stand-in for RhinoCommon (host of Surface Components): surface makers without an exact short method (ruled, extrusion to a
' point, rail revolution, network), built as splines through samples of their curves. The network surface is a Gordon surface on
' parameters averaged from the curves' crossings (curves taken in the order given); its continuity settings and tolerances
' are accepted and ignored.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    ''' <summary>The profile moved along the direction vector (an Extrusion, exact).</summary>
    Public Shared Function CreateExtrusion(profileCurve As Curve, direction As Vector3d) As Surface
      If profileCurve Is Nothing OrElse Not direction.IsValid OrElse direction.IsZero Then Return Nothing
      Dim p0 As Point3d = profileCurve.PointAt(profileCurve.Domain.T0)
      Dim e As New Extrusion()
      If Not e.SetPathAndUp(p0, p0 + direction, New Plane(p0, direction).XAxis) Then Return Nothing
      e.m_profiles.Add(profileCurve.DuplicateCurve())
      Return e
    End Function

    ''' <summary>Straight lines from each profile point to the apex: u the profile parameter, v from 0 (profile) to 1 (apex).</summary>
    Public Shared Function CreateExtrusionToPoint(profileCurve As Curve, apexPoint As Point3d) As Surface
      If profileCurve Is Nothing OrElse Not apexPoint.IsValid Then Return Nothing
      Dim br As List(Of Integer) = Nothing
      Dim s As Double() = SurfaceMaking.RowParams({profileCurve}, br)
      Dim apex As Point3d() = Enumerable.Repeat(apexPoint, s.Length).ToArray()
      Return SurfaceMaking.ThroughRows({SurfaceMaking.Row(profileCurve, s), apex}, s, br, profileCurve.Domain, {0.0, 1.0}, 1)
    End Function
  End Class

  Partial Public Class NurbsSurface
    ''' <summary>Straight lines between points at equal normalized parameters: u over curveA's domain, v from 0 (A) to 1 (B).</summary>
    Public Shared Function CreateRuledSurface(curveA As Curve, curveB As Curve) As NurbsSurface
      If curveA Is Nothing OrElse curveB Is Nothing OrElse Not curveA.IsValid OrElse Not curveB.IsValid Then Return Nothing
      Dim br As List(Of Integer) = Nothing
      Dim s As Double() = SurfaceMaking.RowParams({curveA, curveB}, br)
      Return SurfaceMaking.ThroughRows({SurfaceMaking.Row(curveA, s), SurfaceMaking.Row(curveB, s)}, s, br, curveA.Domain, {0.0, 1.0}, 1)
    End Function

    ''' <summary>
    ''' The profile turned about the axis to follow the rail: at each rail point the profile is rotated to the rail
    ''' point's angle about the axis, and scaled about the axis start so the rail start goes to the rail point (in height
    ''' too when scaleHeight is set). u is the profile parameter, v the rail's.
    ''' </summary>
    Public Shared Function CreateRailRevolvedSurface(profile As Curve, rail As Curve, axis As Line, scaleHeight As Boolean) As NurbsSurface
      If profile Is Nothing OrElse rail Is Nothing OrElse Not axis.IsValid OrElse axis.Length = 0 Then Return Nothing
      Dim z As Vector3d = axis.Direction
      z.Unitize()
      Dim r0 As Point3d = rail.PointAt(rail.Domain.T0)
      Dim pl As New Plane(axis.From, r0 - axis.From - ((r0 - axis.From) * z) * z, Vector3d.CrossProduct(z, r0 - axis.From))
      If Not pl.IsValid OrElse Math.Abs(pl.ZAxis * z) < 0.99 Then Return Nothing
      Dim rad0 As Double = (r0 - axis.From) * pl.XAxis, h0 As Double = (r0 - axis.From) * z
      If rad0 <= 0 Then Return Nothing
      Dim bu As List(Of Integer) = Nothing, bv As List(Of Integer) = Nothing
      Dim s As Double() = SurfaceMaking.RowParams({profile}, bu), t As Double() = SurfaceMaking.RowParams({rail}, bv)
      Dim prof As Point3d() = SurfaceMaking.Row(profile, s)
      Dim rows As New List(Of Point3d())
      For Each tv As Double In t
        Dim q As Vector3d = SurfaceMaking.At(rail, tv) - axis.From
        Dim h As Double = q * z, radial As Vector3d = q - h * z
        Dim ang As Double = Math.Atan2(radial * pl.YAxis, radial * pl.XAxis)
        Dim k As Double = radial.Length / rad0
        Dim kh As Double = If(scaleHeight AndAlso h0 <> 0, h / h0, 1.0)
        Dim dh As Double = If(scaleHeight AndAlso h0 <> 0, 0.0, h - h0)
        Dim xf As Transform = Rhino.Geometry.Transform.Rotation(ang, z, axis.From)
        rows.Add(prof.Select(Function(p)
                               Dim d As Vector3d = p - axis.From
                               Dim ph As Double = d * z
                               Dim pp As Point3d = axis.From + k * (d - ph * z) + (kh * ph + dh) * z
                               pp.Transform(xf)
                               Return pp
                             End Function).ToArray())
      Next
      Return SurfaceMaking.ThroughRows(rows, s, bu, profile.Domain, t.Select(Function(x) rail.Domain.ParameterAt(x)).ToArray(), 3, bv)
    End Function

    ''' <summary>
    ''' A Gordon surface: the loft of the U curves plus the loft of the V curves minus the spline through their crossings
    ''' (see the file header); error is 0 on success.
    ''' </summary>
    Public Shared Function CreateNetworkSurface(uCurves As IEnumerable(Of Curve), uContinuityStart As Integer, uContinuityEnd As Integer, vCurves As IEnumerable(Of Curve), vContinuityStart As Integer, vContinuityEnd As Integer, edgeTolerance As Double, interiorTolerance As Double, angleTolerance As Double, ByRef [error] As Integer) As NurbsSurface
      Dim us As List(Of Curve) = uCurves.Where(Function(c) c IsNot Nothing).ToList(), vs As List(Of Curve) = vCurves.Where(Function(c) c IsNot Nothing).ToList()
      [error] = 1
      If us.Count < 2 OrElse vs.Count < 2 Then Return Nothing
      ' Crossings by alternating closest points; s(i, j) on U curve i, r(i, j) on V curve j (normalized).
      Dim s(us.Count - 1, vs.Count - 1) As Double, r(us.Count - 1, vs.Count - 1) As Double, x(us.Count - 1, vs.Count - 1) As Point3d
      For i As Integer = 0 To us.Count - 1
        For j As Integer = 0 To vs.Count - 1
          Dim p As Point3d = SurfaceMaking.At(vs(j), 0.5), tu As Double, tv As Double
          For k As Integer = 1 To 12
            us(i).ClosestPoint(p, tu) : p = us(i).PointAt(tu)
            vs(j).ClosestPoint(p, tv) : p = vs(j).PointAt(tv)
          Next
          If p.DistanceTo(us(i).PointAt(tu)) > Math.Max(edgeTolerance, 0.001) * 10 Then Return Nothing
          s(i, j) = us(i).Domain.NormalizedParameterAt(tu) : r(i, j) = vs(j).Domain.NormalizedParameterAt(tv) : x(i, j) = p
        Next
      Next
      Dim uAt As Double() = Enumerable.Range(0, vs.Count).Select(Function(j) Enumerable.Range(0, us.Count).Average(Function(i) s(i, j))).ToArray()
      Dim vAt As Double() = Enumerable.Range(0, us.Count).Select(Function(i) Enumerable.Range(0, vs.Count).Average(Function(j) r(i, j))).ToArray()
      If Not Increasing(uAt) OrElse Not Increasing(vAt) Then Return Nothing
      Dim bu As List(Of Integer) = Nothing, bv As List(Of Integer) = Nothing
      Dim su As Double() = SurfaceMaking.RowParams(us, bu), sv As Double() = SurfaceMaking.RowParams(vs, bv)
      Dim unit As New Interval(0, 1)
      Dim loftU As NurbsSurface = SurfaceMaking.ThroughRows(us.Select(Function(c) SurfaceMaking.Row(c, su)).ToList(), su, bu, unit, vAt, 3)
      Dim loftV As NurbsSurface = SurfaceMaking.ThroughRows(vs.Select(Function(c) SurfaceMaking.Row(c, sv)).ToList(), sv, bv, unit, uAt, 3)
      Dim grid(vs.Count - 1, us.Count - 1) As Point3d
      For i As Integer = 0 To us.Count - 1
        For j As Integer = 0 To vs.Count - 1 : grid(j, i) = x(i, j) : Next
      Next
      Dim cross As NurbsSurface = NurbsSurface.Interpolate(grid, uAt, vAt, 3, 3)
      [error] = 0
      Return SurfaceMaking.FromFunction(Function(u, v) loftU.PointAt(u, v) + (loftV.PointAt(v, u) - cross.PointAt(u, v)), unit, unit)
    End Function

    Private Shared Function Increasing(t As Double()) As Boolean
      For i As Integer = 1 To t.Length - 1
        If Not t(i) > t(i - 1) Then Return False
      Next
      Return True
    End Function
  End Class

  ''' <summary>Lofts: the curves become rows of samples at common normalized parameters, and a spline runs through the rows.</summary>
  Friend Module Loft
    Function Through(curves As IList(Of Curve), startPoint As Point3d, endPoint As Point3d, type As LoftType, closed As Boolean) As NurbsSurface
      If curves Is Nothing OrElse curves.Count = 0 Then Return Nothing
      Dim br As List(Of Integer) = Nothing
      Dim s As Double() = SurfaceMaking.RowParams(curves, br)
      Dim rows As New List(Of Point3d())
      If startPoint.IsValid Then rows.Add(Enumerable.Repeat(startPoint, s.Length).ToArray())
      For Each c As Curve In curves
        rows.Add(SurfaceMaking.Row(c, s))
      Next
      If endPoint.IsValid Then rows.Add(Enumerable.Repeat(endPoint, s.Length).ToArray())
      If closed AndAlso rows.Count > 2 Then rows.Add(rows(0))
      If rows.Count < 2 Then Return Nothing
      Dim deg As Integer = If(type = LoftType.Straight OrElse type = LoftType.Developable, 1, 3)
      Return SurfaceMaking.ThroughRows(rows, s, br, curves(0).Domain, SurfaceMaking.RowSpacing(rows, type = LoftType.Uniform), deg)
    End Function
  End Module
End Namespace
