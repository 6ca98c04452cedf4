' Stand-in for RhinoCommon (host of Surface Components): spans of surfaces (the distinct knots of a NURBS surface; one span for any other surface), the NURBS form of a face, and the control point grid of a NurbsSurface with its Greville points.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    ''' <summary>The span boundaries in a direction: the domain's ends for a surface without knots.</summary>
    Public Overridable Function GetSpanVector(direction As Integer) As Double()
      Dim d As Interval = Domain(direction)
      Return New Double() {d.Min, d.Max}
    End Function

    Public Function SpanCount(direction As Integer) As Integer
      Return GetSpanVector(direction).Length - 1
    End Function
  End Class

  Partial Public Class NurbsSurface
    ''' <summary>The distinct knots inside the domain.</summary>
    Public Overrides Function GetSpanVector(direction As Integer) As Double()
      Dim d As Interval = Domain(direction)
      Dim spans As New List(Of Double)
      For Each k As Double In m_knots(direction)
        If k >= d.Min AndAlso k <= d.Max AndAlso (spans.Count = 0 OrElse k > spans(spans.Count - 1)) Then spans.Add(k)
      Next
      Return spans.ToArray()
    End Function

    Public ReadOnly Property Points As NurbsSurfacePointList
      Get
        Return New NurbsSurfacePointList(Me)
      End Get
    End Property
  End Class

  Partial Public Class BrepFace
    ''' <summary>The NURBS form of the face's surface.</summary>
    Public Overrides Function ToNurbsSurface() As NurbsSurface
      Return m_surface.ToNurbsSurface()
    End Function

    Public Overrides Function GetSpanVector(direction As Integer) As Double()
      Return m_surface.GetSpanVector(direction)
    End Function
  End Class

  ''' <summary>The control points of a NurbsSurface, u index first, as a live view of the surface.</summary>
  Public Class NurbsSurfacePointList
    Private ReadOnly m_surface As NurbsSurface

    Friend Sub New(surface As NurbsSurface)
      m_surface = surface
    End Sub

    Public ReadOnly Property CountU As Integer
      Get
        Return m_surface.m_cv.GetLength(0)
      End Get
    End Property

    Public ReadOnly Property CountV As Integer
      Get
        Return m_surface.m_cv.GetLength(1)
      End Get
    End Property

    Public Function GetControlPoint(u As Integer, v As Integer) As ControlPoint
      Return New ControlPoint() With {.Location = m_surface.m_cv(u, v), .Weight = m_surface.m_w(u, v)}
    End Function

    Public Function SetControlPoint(u As Integer, v As Integer, cp As ControlPoint) As Boolean
      If u < 0 OrElse v < 0 OrElse u >= CountU OrElse v >= CountV Then Return False
      m_surface.m_cv(u, v) = cp.Location
      m_surface.m_w(u, v) = cp.Weight
      Return True
    End Function

    ''' <summary>Greville abscissae: the average of the degree knots after the point's first knot, in each direction.</summary>
    Public Function GetGrevillePoint(u As Integer, v As Integer) As Point2d
      Return New Point2d(Greville(0, u), Greville(1, v))
    End Function

    Private Function Greville(direction As Integer, index As Integer) As Double
      Dim p As Integer = m_surface.m_degree(direction), k As Double() = m_surface.m_knots(direction)
      Dim sum As Double = 0
      For i As Integer = index + 1 To index + p
        sum += k(i)
      Next
      Return sum / p
    End Function
  End Class
End Namespace
