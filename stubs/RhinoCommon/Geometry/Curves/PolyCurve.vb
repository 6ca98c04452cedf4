' Stand-in for RhinoCommon (host of Surface Components): PolyCurve, segments end to end, each keeping the length of its own domain in the polycurve's domain.
Namespace Rhino.Geometry
  Public Class PolyCurve
    Inherits Curve
    Private ReadOnly m_segments As New List(Of Curve)
    ' m_breaks(i) .. m_breaks(i + 1) is segment i's part of the domain.
    Private ReadOnly m_breaks As New List(Of Double) From {0.0}

    Public Sub New()
    End Sub

    Public Function Append(curve As Curve) As Boolean
      If curve Is Nothing Then Return False
      Dim pc As PolyCurve = TryCast(curve, PolyCurve)
      If pc IsNot Nothing Then
        For Each s As Curve In pc.m_segments
          Append(s)
        Next
        Return True
      End If
      ' The copy is added exactly as given, with no check that its start meets the polycurve's
      ' current end and no move to close a gap. A closed curve is accepted even after other
      ' segments. RhinoCommon's Append instead matches the new start to the end and fails for a
      ' closed polycurve, or for a closed new segment once segments exist.
      m_segments.Add(curve.DuplicateCurve())
      m_breaks.Add(m_breaks(m_breaks.Count - 1) + curve.Domain.Length)
      Return True
    End Function

    Public Function Append(line As Line) As Boolean
      Return Append(New LineCurve(line))
    End Function

    Public ReadOnly Property SegmentCount As Integer
      Get
        Return m_segments.Count
      End Get
    End Property

    Public Function SegmentCurve(index As Integer) As Curve
      Return m_segments(index)
    End Function

    Public Function Explode() As Curve()
      Return m_segments.Select(Function(s) s.DuplicateCurve()).ToArray()
    End Function

    Public Overrides Property Domain As Interval
      Get
        Return New Interval(m_breaks(0), m_breaks(m_breaks.Count - 1))
      End Get
      Set(value As Interval)
        Dim d As Interval = Domain
        For i As Integer = 0 To m_breaks.Count - 1
          m_breaks(i) = value.ParameterAt(d.NormalizedParameterAt(m_breaks(i)))
        Next
      End Set
    End Property

    Private Function SegmentIndex(t As Double) As Integer
      Dim i As Integer = 0
      While i < m_segments.Count - 1 AndAlso t >= m_breaks(i + 1)
        i += 1
      End While
      Return i
    End Function

    Private Function ToSegment(i As Integer, t As Double) As Double
      Return m_segments(i).Domain.ParameterAt(New Interval(m_breaks(i), m_breaks(i + 1)).NormalizedParameterAt(t))
    End Function

    Public Overrides Function PointAt(t As Double) As Point3d
      If m_segments.Count = 0 Then Return Point3d.Unset
      Dim i As Integer = SegmentIndex(t)
      Return m_segments(i).PointAt(ToSegment(i, t))
    End Function

    Friend Overrides Function SampleParameters() As List(Of Double)
      Dim ts As New List(Of Double) From {m_breaks(0)}
      For i As Integer = 0 To m_segments.Count - 1
        Dim sd As Interval = m_segments(i).Domain, pd As New Interval(m_breaks(i), m_breaks(i + 1))
        For Each s As Double In m_segments(i).SampleParameters().Skip(1)
          ts.Add(pd.ParameterAt(sd.NormalizedParameterAt(s)))
        Next
      Next
      Return ts
    End Function

    Public Overrides ReadOnly Property Degree As Integer
      Get
        Return If(m_segments.Count = 0, 1, m_segments.Max(Function(s) s.Degree))
      End Get
    End Property

    Public Overrides ReadOnly Property SpanCount As Integer
      Get
        Return m_segments.Sum(Function(s) s.SpanCount)
      End Get
    End Property

    Public Overrides Function GetLength() As Double
      Return m_segments.Sum(Function(s) s.GetLength())
    End Function

    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      Dim res As New Polyline()
      For Each s As Curve In m_segments
        Dim pl As Polyline = Nothing
        If Not s.TryGetPolyline(pl) Then Return False
        res.AddRange(If(res.Count = 0, pl, pl.Skip(1)))
      Next
      polyline = res
      Return True
    End Function

    Public Overrides Function ToNurbsCurve() As NurbsCurve
      Dim pl As Polyline = Nothing
      If TryGetPolyline(pl) Then Return NurbsCurve.CreatePolyline(pl, m_breaks)
      Return MyBase.ToNurbsCurve()
    End Function

    Public Overrides Function Reverse() As Boolean
      For Each s As Curve In m_segments
        If Not s.Reverse() Then Return False
      Next
      m_segments.Reverse()
      Dim bs As List(Of Double) = m_breaks.Select(Function(b) -b).Reverse().ToList()
      m_breaks.Clear()
      m_breaks.AddRange(bs)
      Return True
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Return m_segments.All(Function(s) s.Transform(xform))
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Dim pc As New PolyCurve()
      For Each s As Curve In m_segments
        pc.Append(s)
      Next
      pc.Domain = Domain
      Return pc
    End Function
  End Class
End Namespace
