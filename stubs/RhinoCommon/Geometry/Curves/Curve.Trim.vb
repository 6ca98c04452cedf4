' Stand-in for RhinoCommon (host of Surface Components): Curve.Trim, the part of a curve over a sub-interval of its domain, evaluated on the curve itself.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Curve
    ''' <summary>The part of the curve over the interval (over the whole domain, the whole curve); Nothing when the interval is not increasing.</summary>
    Public Function Trim(domain As Interval) As Curve
      If Not domain.T0 < domain.T1 Then Return Nothing
      Return New TrimmedCurve(DuplicateCurve(), domain)
    End Function
  End Class

  ''' <summary>A part of a curve, over the curve's own parameters until its Domain is set.</summary>
  Friend Class TrimmedCurve
    Inherits Curve
    Private ReadOnly m_curve As Curve
    Private ReadOnly m_part As Interval
    Private m_domain As Interval

    Public Sub New(curve As Curve, part As Interval)
      m_curve = curve : m_part = part : m_domain = part
    End Sub

    Public Overrides Property Domain As Interval
      Get
        Return m_domain
      End Get
      Set(value As Interval)
        m_domain = value
      End Set
    End Property

    Public Overrides Function PointAt(t As Double) As Point3d
      Return m_curve.PointAt(m_part.ParameterAt(m_domain.NormalizedParameterAt(t)))
    End Function

    ''' <summary>The curve's own sample parameters inside the part, with the part's ends.</summary>
    Friend Overrides Function SampleParameters() As List(Of Double)
      Dim ts As New List(Of Double) From {m_domain.T0}
      For Each t As Double In m_curve.SampleParameters()
        If t > m_part.T0 AndAlso t < m_part.T1 Then ts.Add(m_domain.ParameterAt(m_part.NormalizedParameterAt(t)))
      Next
      ts.Add(m_domain.T1)
      Return ts
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Return m_curve.Transform(xform)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New TrimmedCurve(m_curve.DuplicateCurve(), m_part) With {.Domain = m_domain}
    End Function
  End Class
End Namespace
