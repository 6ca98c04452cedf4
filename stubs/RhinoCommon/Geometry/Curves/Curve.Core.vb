' Stand-in for RhinoCommon (host of Surface Components): what every curve derives from Domain and PointAt: ends, derivatives, frames, length, division, closest point, planarity, bounding box, join and projection.
' Length, division, closest point and planarity work on the curve's sample polyline (SampleParameters), refined on PointAt where that is a few lines.
' Tolerances given to ToPolyline and JoinCurves beyond the join distance are accepted and ignored.
Namespace Rhino.Geometry
  Public Enum CurveEvaluationSide
    [Default] = 0
    Below = -1
    Above = 1
  End Enum

  ''' <summary>
  ''' Only six members are declared here. RhinoCommon's Continuity also has C2, G2 and further
  ''' kinds, so code that names those will not compile against this stub.
  ''' </summary>
  Public Enum Continuity
    None = 0
    C0_continuous = 1
    C1_continuous = 2
    G1_continuous = 3
    C0_locus_continuous = 11
    C1_locus_continuous = 12
    G1_locus_continuous = 13
  End Enum

  Partial Public MustInherit Class Curve
    ''' <summary>Parameters of a polyline that follows the curve closely (about 1e-5 relative); subclasses give their exact breaks.</summary>
    Friend Overridable Function SampleParameters() As List(Of Double)
      Return UniformParameters(Domain, 256)
    End Function

    Friend Shared Function UniformParameters(d As Interval, n As Integer) As List(Of Double)
      Dim ts As New List(Of Double)(n + 1)
      For i As Integer = 0 To n
        ts.Add(d.ParameterAt(i / n))
      Next
      Return ts
    End Function

    Friend Function SamplePoints(ts As List(Of Double)) As Polyline
      Dim pl As New Polyline(ts.Count)
      For Each t As Double In ts
        pl.Add(PointAt(t))
      Next
      Return pl
    End Function

    ''' <summary>The sample polyline of the curve.</summary>
    Friend Function Sampled() As Polyline
      Return SamplePoints(SampleParameters())
    End Function

    Public ReadOnly Property PointAtStart As Point3d
      Get
        Return PointAt(Domain.T0)
      End Get
    End Property

    Public ReadOnly Property PointAtEnd As Point3d
      Get
        Return PointAt(Domain.T1)
      End Get
    End Property

    Public Overridable ReadOnly Property IsClosed As Boolean
      Get
        Return PointAtStart.DistanceTo(PointAtEnd) <= RhinoMath.ZeroTolerance AndAlso GetLength() > 10 * RhinoMath.ZeroTolerance
      End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return Domain.IsValid AndAlso Domain.Length > 0 AndAlso PointAtStart.IsValid AndAlso GetLength() > RhinoMath.ZeroTolerance
      End Get
    End Property

    Public Overridable ReadOnly Property Degree As Integer
      Get
        Return 1
      End Get
    End Property

    Public Overridable ReadOnly Property SpanCount As Integer
      Get
        Return SampleParameters().Count - 1
      End Get
    End Property

    ''' <summary>Point and derivatives by finite differences on PointAt; Below and Above take one-sided differences.</summary>
    Public Function DerivativeAt(t As Double, derivativeCount As Integer, side As CurveEvaluationSide) As Vector3d()
      Dim d As Interval = Domain
      Dim h As Double = 0.0001 * d.Length
      Dim a As Double, b As Double
      Select Case side
        Case CurveEvaluationSide.Above : a = t : b = t + 2 * h
        Case CurveEvaluationSide.Below : a = t - 2 * h : b = t
        Case Else : a = t - h : b = t + h
      End Select
      If a < d.Min Then a = d.Min : b = a + 2 * h
      If b > d.Max Then b = d.Max : a = b - 2 * h
      Dim m As Double = 0.5 * (a + b)
      Dim pa As Point3d = PointAt(a), pm As Point3d = PointAt(m), pb As Point3d = PointAt(b)
      Dim res(derivativeCount) As Vector3d
      res(0) = New Vector3d(PointAt(t))
      ' The first and second derivatives are finite-difference estimates with a step of 1e-4 of
      ' the domain length. The first is a central difference, moved to t using the second
      ' difference. RhinoCommon returns exact derivatives instead.
      If derivativeCount >= 1 Then res(1) = (pb - pa) / (b - a) + ((pb - pm) - (pm - pa)) / (h * h) * (t - m)
      If derivativeCount >= 2 Then res(2) = ((pb - pm) - (pm - pa)) / (h * h)
      ' Third and higher derivatives come back as zero vectors in this stub, whereas RhinoCommon
      ' evaluates them from the curve.
      For i As Integer = 3 To derivativeCount
        res(i) = Vector3d.Zero
      Next
      Return res
    End Function

    Public Function DerivativeAt(t As Double, derivativeCount As Integer) As Vector3d()
      Return DerivativeAt(t, derivativeCount, CurveEvaluationSide.Default)
    End Function

    Public Overridable Function TangentAt(t As Double) As Vector3d
      Dim v As Vector3d = DerivativeAt(t, 1)(1)
      v.Unitize()
      Return v
    End Function

    Public ReadOnly Property TangentAtStart As Vector3d
      Get
        Return TangentAt(Domain.T0)
      End Get
    End Property

    Public ReadOnly Property TangentAtEnd As Vector3d
      Get
        Return TangentAt(Domain.T1)
      End Get
    End Property

    ''' <summary>Curvature vector k = (d2 - (d2.T)T) / |d1|^2.</summary>
    Public Function CurvatureAt(t As Double) As Vector3d
      Dim d As Vector3d() = DerivativeAt(t, 2)
      Dim len2 As Double = d(1) * d(1)
      If len2 <= 0 Then Return Vector3d.Zero
      Dim tan As Vector3d = d(1) / Math.Sqrt(len2)
      Return (d(2) - (d(2) * tan) * tan) / len2
    End Function

    ''' <summary>Frame at t: X along the tangent, Y toward the centre of curvature (or any perpendicular on a straight piece).</summary>
    Public Function FrameAt(t As Double, ByRef plane As Plane) As Boolean
      Dim tan As Vector3d = TangentAt(t)
      If tan.IsTiny() Then Return False
      Dim k As Vector3d = CurvatureAt(t)
      If k.Length < 1.0E-08 Then k = Perpendicular(tan)
      plane = New Plane(PointAt(t), tan, k)
      Return True
    End Function

    ''' <summary>Frame at t with the tangent as Z.</summary>
    Public Function PerpendicularFrameAt(t As Double, ByRef plane As Plane) As Boolean
      Dim tan As Vector3d = TangentAt(t)
      If tan.IsTiny() Then Return False
      Dim x As Vector3d = Perpendicular(tan)
      plane = New Plane(PointAt(t), x, Vector3d.CrossProduct(tan, x))
      Return True
    End Function

    Friend Shared Function Perpendicular(v As Vector3d) As Vector3d
      Dim a As Vector3d = If(Math.Abs(v.Z) < 0.9 * v.Length, Vector3d.ZAxis, Vector3d.XAxis)
      Dim p As Vector3d = Vector3d.CrossProduct(a, v)
      p.Unitize()
      Return p
    End Function

    Public Overridable Function GetLength() As Double
      Dim pl As Polyline = Sampled()
      Dim s As Double = 0
      For i As Integer = 1 To pl.Count - 1
        s += pl(i - 1).DistanceTo(pl(i))
      Next
      Return s
    End Function

    Public Function GetLength(subdomain As Interval) As Double
      Dim ts As New List(Of Double)
      ts.Add(subdomain.Min)
      For Each t As Double In SampleParameters()
        If t > subdomain.Min AndAlso t < subdomain.Max Then ts.Add(t)
      Next
      ts.Add(subdomain.Max)
      Dim pl As Polyline = SamplePoints(ts)
      Dim s As Double = 0
      For i As Integer = 1 To pl.Count - 1
        s += pl(i - 1).DistanceTo(pl(i))
      Next
      Return s
    End Function

    ''' <summary>Parameter at which the arc length from the start is the given length (on the sample polyline, refined by bisection).</summary>
    Public Function LengthParameter(segmentLength As Double, ByRef t As Double) As Boolean
      Dim ts As List(Of Double) = SampleParameters()
      Dim pl As Polyline = SamplePoints(ts)
      If segmentLength < 0 Then Return False
      Dim s As Double = 0
      For i As Integer = 1 To pl.Count - 1
        Dim l As Double = pl(i - 1).DistanceTo(pl(i))
        If s + l >= segmentLength OrElse i = pl.Count - 1 Then
          If s + l < segmentLength - 1.0E-09 * (s + l) - RhinoMath.ZeroTolerance Then Return False
          Dim f As Double = If(l > 0, Math.Min(1.0, (segmentLength - s) / l), 0)
          t = ts(i - 1) + f * (ts(i) - ts(i - 1))
          Return True
        End If
        s += l
      Next
      Return False
    End Function

    Public Function NormalizedLengthParameter(s As Double, ByRef t As Double) As Boolean
      If s < 0 OrElse s > 1 Then Return False
      Return LengthParameter(s * GetLength(), t)
    End Function

    Public Function PointAtNormalizedLength(length As Double) As Point3d
      Dim t As Double
      If Not NormalizedLengthParameter(length, t) Then Return Point3d.Unset
      Return PointAt(t)
    End Function

    ''' <summary>Parameters of count equal-length segments (count + 1 points with ends, one fewer end on closed curves).</summary>
    Public Function DivideByCount(segmentCount As Integer, includeEnds As Boolean) As Double()
      If segmentCount < 1 Then Return Nothing
      Dim total As Double = GetLength()
      Dim res As New List(Of Double)
      For i As Integer = 0 To segmentCount
        If (i = 0 OrElse i = segmentCount) AndAlso Not includeEnds Then Continue For
        If i = segmentCount AndAlso IsClosed Then Continue For
        Dim t As Double
        If i = 0 Then
          t = Domain.T0
        ElseIf i = segmentCount Then
          t = Domain.T1
        ElseIf Not LengthParameter(total * i / segmentCount, t) Then
          Return Nothing
        End If
        res.Add(t)
      Next
      Return res.ToArray()
    End Function

    Public Function DivideByCount(segmentCount As Integer, includeEnds As Boolean, ByRef points As Point3d()) As Double()
      Dim ts As Double() = DivideByCount(segmentCount, includeEnds)
      points = If(ts Is Nothing, Nothing, ts.Select(Function(t) PointAt(t)).ToArray())
      Return ts
    End Function

    ''' <summary>Parameters every segmentLength of arc length from the start.</summary>
    Public Function DivideByLength(segmentLength As Double, includeEnds As Boolean) As Double()
      If segmentLength <= 0 Then Return Nothing
      Dim total As Double = GetLength()
      If segmentLength > total Then Return Nothing
      Dim res As New List(Of Double)
      If includeEnds Then res.Add(Domain.T0)
      Dim n As Integer = CInt(Math.Floor(total / segmentLength + 1.0E-09))
      For i As Integer = 1 To n
        Dim t As Double
        If i * segmentLength >= total * (1 - 1.0E-09) Then
          If includeEnds AndAlso Not IsClosed Then res.Add(Domain.T1)
          Exit For
        End If
        If LengthParameter(i * segmentLength, t) Then res.Add(t)
      Next
      Return res.ToArray()
    End Function

    Public Function DivideByLength(segmentLength As Double, includeEnds As Boolean, ByRef points As Point3d()) As Double()
      Dim ts As Double() = DivideByLength(segmentLength, includeEnds)
      points = If(ts Is Nothing, Nothing, ts.Select(Function(t) PointAt(t)).ToArray())
      Return ts
    End Function

    ''' <summary>Nearest sample segment, then a golden-section search on PointAt around it.</summary>
    Public Function ClosestPoint(testPoint As Point3d, ByRef t As Double) As Boolean
      Dim ts As List(Of Double) = SampleParameters()
      Dim pl As Polyline = SamplePoints(ts)
      Dim best As Double = Double.MaxValue, bi As Integer = 0
      For i As Integer = 1 To pl.Count - 1
        Dim seg As New Line(pl(i - 1), pl(i))
        Dim d As Double = seg.DistanceTo(testPoint, True)
        If d < best Then best = d : bi = i
      Next
      Dim a As Double = ts(Math.Max(bi - 2, 0)), b As Double = ts(Math.Min(bi + 1, ts.Count - 1))
      If pl.Count < 2 Then t = Domain.T0 : Return True
      Dim g As Double = (Math.Sqrt(5) - 1) / 2
      For k As Integer = 0 To 80
        Dim c As Double = b - g * (b - a), e As Double = a + g * (b - a)
        If PointAt(c).DistanceTo(testPoint) <= PointAt(e).DistanceTo(testPoint) Then b = e Else a = c
      Next
      t = 0.5 * (a + b)
      Return True
    End Function

    Public Function ClosestPoint(testPoint As Point3d, ByRef t As Double, maximumDistance As Double) As Boolean
      If Not ClosestPoint(testPoint, t) Then Return False
      Return maximumDistance <= 0 OrElse PointAt(t).DistanceTo(testPoint) <= maximumDistance
    End Function

    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Dim t As Double
      ClosestPoint(testPoint, t)
      Return PointAt(t)
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      ' The accurate flag is ignored, and the box covers only the sample points, so parts of the
      ' curve between samples can lie outside it. RhinoCommon's box always contains the curve, and
      ' is looser when accurate is false.
      Return New BoundingBox(Sampled())
    End Function

    ''' <summary>Box in the plane's coordinates.</summary>
    Public Overloads Function GetBoundingBox(plane As Plane) As BoundingBox
      Dim pts As New List(Of Point3d)
      For Each p As Point3d In Sampled()
        Dim u As Double, v As Double
        plane.ClosestParameter(p, u, v)
        pts.Add(New Point3d(u, v, plane.DistanceTo(p)))
      Next
      Return New BoundingBox(pts)
    End Function

    Public Function IsLinear() As Boolean
      Return IsLinear(RhinoMath.ZeroTolerance)
    End Function

    Public Function IsLinear(tolerance As Double) As Boolean
      Dim ln As New Line(PointAtStart, PointAtEnd)
      If ln.Length <= tolerance Then Return False
      For Each p As Point3d In Sampled()
        If ln.DistanceTo(p, True) > tolerance Then Return False
      Next
      Return True
    End Function

    Public Function IsPlanar() As Boolean
      Return IsPlanar(RhinoMath.ZeroTolerance)
    End Function

    Public Function IsPlanar(tolerance As Double) As Boolean
      Dim pl As Plane
      Return TryGetPlane(pl, tolerance)
    End Function

    Public Function TryGetPlane(ByRef plane As Plane) As Boolean
      Return TryGetPlane(plane, RhinoMath.ZeroTolerance)
    End Function

    ''' <summary>Least-squares plane of the samples; a straight curve gets a plane through it.</summary>
    Public Function TryGetPlane(ByRef plane As Plane, tolerance As Double) As Boolean
      If IsLinear(tolerance) Then
        Dim dir As Vector3d = PointAtEnd - PointAtStart
        plane = New Plane(PointAtStart, dir, Vector3d.CrossProduct(Perpendicular(dir), dir))
        Return True
      End If
      Dim pts As Polyline = Sampled()
      Dim fit As Plane, dev As Double
      If Plane.FitPlaneToPoints(pts, fit, dev) <> PlaneFitResult.Success Then Return False
      If dev > Math.Max(tolerance, 1.0E-09 * New BoundingBox(pts).Diagonal.Length) Then Return False
      ' Orient the normal by the curve's winding where it is closed.
      Dim area As Vector3d = Vector3d.Zero
      For i As Integer = 1 To pts.Count - 1
        area += Vector3d.CrossProduct(pts(i - 1) - fit.Origin, pts(i) - fit.Origin)
      Next
      If area * fit.ZAxis < 0 Then fit = New Plane(fit.Origin, fit.XAxis, -fit.YAxis)
      plane = fit
      Return True
    End Function

    Public Function IsInPlane(testPlane As Plane) As Boolean
      Return IsInPlane(testPlane, RhinoMath.ZeroTolerance)
    End Function

    Public Function IsInPlane(testPlane As Plane, tolerance As Double) As Boolean
      For Each p As Point3d In Sampled()
        If Math.Abs(testPlane.DistanceTo(p)) > Math.Max(tolerance, 1.0E-09) Then Return False
      Next
      Return True
    End Function

    ''' <summary>The curve as a polyline when it is one (degree 1 at its breaks).</summary>
    Public Overridable Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      ' This base returns False for every curve unless a subclass overrides it, while RhinoCommon
      ' recognizes polyline-shaped curves of any type. ToPolyline then falls back to the sample
      ' polyline.
      Return False
    End Function

    ''' <summary>A polyline approximation; maxSegments above 0 caps the count, the tolerances are ignored.</summary>
    Public Function ToPolyline(mainSegmentCount As Integer, subSegmentCount As Integer, maxAngleRadians As Double, maxChordLengthRatio As Double, maxAspectRatio As Double, tolerance As Double, minEdgeLength As Double, maxEdgeLength As Double, keepStartPoint As Boolean) As PolylineCurve
      Dim pl As Polyline = Nothing
      If Not TryGetPolyline(pl) Then pl = Sampled()
      Return New PolylineCurve(pl)
    End Function

    Public Function ToPolyline(tolerance As Double, angleTolerance As Double, minimumLength As Double, maximumLength As Double) As PolylineCurve
      Return ToPolyline(0, 0, angleTolerance, 0, 0, tolerance, minimumLength, maximumLength, True)
    End Function

    ''' <summary>A degree-1 NURBS through the sample polyline; subclasses give their exact form.</summary>
    Public Overridable Function ToNurbsCurve() As NurbsCurve
      Dim ts As List(Of Double) = SampleParameters()
      Return NurbsCurve.CreatePolyline(SamplePoints(ts), ts)
    End Function

    Public Overridable Function Reverse() As Boolean
      ' This returns False unless a subclass overrides it, though RhinoCommon can reverse any
      ' curve. Reversed, and through it JoinCurves, turns to the reversed NURBS form when this
      ' returns False.
      Return False
    End Function

    ''' <summary>Moves the start of a closed curve to t; subclasses that can do it exactly override this.</summary>
    Public Overridable Function ChangeClosedCurveSeam(t As Double) As Boolean
      Return False
    End Function

    ''' <summary>Finds the next parameter in (t0, t1] where the curve kinks (tangents below and above differ by more than 1 degree) or ends.</summary>
    Public Function GetNextDiscontinuity(continuityType As Continuity, t0 As Double, t1 As Double, ByRef t As Double) As Boolean
      ' continuityType is ignored: every call looks for a tangent kink of more than 1 degree at
      ' sample parameters, whereas RhinoCommon tests the kind of continuity that is asked for.
      Dim lo As Double = Math.Min(t0, t1), hi As Double = Math.Max(t0, t1)
      For Each s As Double In SampleParameters()
        If s <= lo + 1.0E-12 OrElse s >= hi - 1.0E-12 Then Continue For
        If s <= Domain.Min OrElse s >= Domain.Max Then Continue For
        Dim a As Vector3d = DerivativeAt(s, 1, CurveEvaluationSide.Below)(1)
        Dim b As Vector3d = DerivativeAt(s, 1, CurveEvaluationSide.Above)(1)
        a.Unitize() : b.Unitize()
        If a * b < Math.Cos(RhinoMath.ToRadians(1)) Then t = s : Return True
      Next
      Return False
    End Function

    ''' <summary>The curve reversed in place, or its NURBS form reversed where it cannot reverse itself.</summary>
    Friend Shared Function Reversed(c As Curve) As Curve
      If c.Reverse() Then Return c
      Dim n As NurbsCurve = c.ToNurbsCurve()
      n.Reverse()
      Return n
    End Function

    Public Shared Function ProjectToPlane(curve As Curve, plane As Plane) As Curve
      If curve Is Nothing Then Return Nothing
      Dim dup As Curve = curve.DuplicateCurve()
      If Not dup.Transform(Rhino.Geometry.Transform.PlanarProjection(plane)) Then Return Nothing
      Return dup
    End Function

    Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve)) As Curve()
      Return JoinCurves(inputCurves, 2 * 0.01)
    End Function

    Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve), joinTolerance As Double) As Curve()
      Return JoinCurves(inputCurves, joinTolerance, False)
    End Function

    ''' <summary>Chains curves whose ends meet within the tolerance (reversing as needed) into PolyCurves; single curves come back duplicated.</summary>
    Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve), joinTolerance As Double, preserveDirection As Boolean) As Curve()
      Dim pool As New List(Of Curve)
      For Each c As Curve In inputCurves
        If c IsNot Nothing Then pool.Add(c.DuplicateCurve())
      Next
      Dim tol As Double = Math.Max(joinTolerance, RhinoMath.ZeroTolerance)
      Dim result As New List(Of Curve)
      While pool.Count > 0
        Dim chain As New List(Of Curve) From {pool(0)}
        pool.RemoveAt(0)
        Dim grown As Boolean = True
        While grown AndAlso Not (chain.Count = 1 AndAlso chain(0).IsClosed) AndAlso Not (chain.Count > 1 AndAlso chain(chain.Count - 1).PointAtEnd.DistanceTo(chain(0).PointAtStart) <= tol)
          grown = False
          For i As Integer = 0 To pool.Count - 1
            Dim c As Curve = pool(i)
            Dim e As Point3d = chain(chain.Count - 1).PointAtEnd, s As Point3d = chain(0).PointAtStart
            If c.PointAtStart.DistanceTo(e) <= tol Then
              chain.Add(c)
            ElseIf Not preserveDirection AndAlso c.PointAtEnd.DistanceTo(e) <= tol Then
              chain.Add(Reversed(c))
            ElseIf c.PointAtEnd.DistanceTo(s) <= tol Then
              chain.Insert(0, c)
            ElseIf Not preserveDirection AndAlso c.PointAtStart.DistanceTo(s) <= tol Then
              chain.Insert(0, Reversed(c))
            Else
              Continue For
            End If
            pool.RemoveAt(i)
            grown = True
            Exit For
          Next
        End While
        If chain.Count = 1 Then
          result.Add(chain(0))
        Else
          Dim pc As New PolyCurve()
          For Each c As Curve In chain
            pc.Append(c)
          Next
          ' Ends that meet within the tolerance are closed with a short segment.
          Dim gap As Double = pc.PointAtEnd.DistanceTo(pc.PointAtStart)
          If gap > RhinoMath.ZeroTolerance AndAlso gap <= tol Then pc.Append(New Line(pc.PointAtEnd, pc.PointAtStart))
          result.Add(pc)
        End If
      End While
      Return result.ToArray()
    End Function
  End Class
End Namespace
