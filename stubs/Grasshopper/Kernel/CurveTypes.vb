' Stand-in for Grasshopper (host of Surface Components): CurveSets (the generations of pieces a region boolean works through) and Param_Line's line-through-box clipping.
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  ''' <summary>Generation0 holds the current pieces; AppendNewCurves collects the next generation, NextGeneration makes it current.</summary>
  Public Class CurveSets
    Private m_generation0 As New List(Of Curve)
    Private m_generation1 As New List(Of Curve)

    Public Sub New(curve As Curve)
      If curve IsNot Nothing Then m_generation0.Add(curve)
    End Sub

    Public ReadOnly Property Generation0 As List(Of Curve)
      Get
        Return m_generation0
      End Get
    End Property

    Public Sub AppendNewCurves(curves As IEnumerable(Of Curve))
      If curves Is Nothing Then Return
      For Each c As Curve In curves
        If c IsNot Nothing Then m_generation1.Add(c)
      Next
    End Sub

    Public Sub NextGeneration()
      m_generation0 = m_generation1
      m_generation1 = New List(Of Curve)
    End Sub
  End Class
End Namespace

Namespace Grasshopper.Kernel.Parameters
  Partial Public Class Param_Line
    ''' <summary>The infinite line through the given one, clipped to the box (slab method); Line.Unset when it misses.</summary>
    Public Shared Function LineThroughBox(line As Line, box As BoundingBox) As Line
      Dim d As Vector3d = line.Direction
      Dim o As Point3d = line.From
      Dim t0 As Double = Double.NegativeInfinity, t1 As Double = Double.PositiveInfinity
      Dim os As Double() = {o.X, o.Y, o.Z}, ds As Double() = {d.X, d.Y, d.Z}
      Dim mins As Double() = {box.Min.X, box.Min.Y, box.Min.Z}, maxs As Double() = {box.Max.X, box.Max.Y, box.Max.Z}
      For k As Integer = 0 To 2
        If Math.Abs(ds(k)) < 1.0E-300 Then
          If os(k) < mins(k) OrElse os(k) > maxs(k) Then Return Line.Unset
        Else
          Dim a As Double = (mins(k) - os(k)) / ds(k), b As Double = (maxs(k) - os(k)) / ds(k)
          t0 = Math.Max(t0, Math.Min(a, b))
          t1 = Math.Min(t1, Math.Max(a, b))
        End If
      Next
      If Double.IsInfinity(t0) OrElse t1 < t0 Then Return Line.Unset
      Return New Line(line.PointAt(t0), line.PointAt(t1))
    End Function
  End Class
End Namespace
