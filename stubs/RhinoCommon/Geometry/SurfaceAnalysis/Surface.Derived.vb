' Stand-in for RhinoCommon (host of Surface Components): surfaces derived from another surface (reversed, transposed, trimmed to a sub-domain, offset along the normal), evaluated exactly through the base surface. Offset takes a tolerance it does not need: the result is S + d·N at every parameter.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    ''' <summary>The surface with the given direction's parameterization reversed over the same domain.</summary>
    Public Function Reverse(direction As Integer) As Surface
      If direction <> 0 AndAlso direction <> 1 Then Return Nothing
      Return New DerivedSurface(Me, direction = 0, direction = 1, False, Domain(0), Domain(1), 0.0)
    End Function

    ''' <summary>The surface with u and v swapped.</summary>
    Public Function Transpose() As Surface
      Return New DerivedSurface(Me, False, False, True, Domain(1), Domain(0), 0.0)
    End Function

    ''' <summary>The part of the surface over the given sub-domain (clipped to the domain).</summary>
    Public Function Trim(u As Interval, v As Interval) As Surface
      Dim du As Interval = Domain(0), dv As Interval = Domain(1)
      Dim cu As New Interval(Math.Max(u.Min, du.Min), Math.Min(u.Max, du.Max))
      Dim cv As New Interval(Math.Max(v.Min, dv.Min), Math.Min(v.Max, dv.Max))
      If Not (cu.Length > 0 AndAlso cv.Length > 0) Then Return Nothing
      Return New DerivedSurface(Me, False, False, False, cu, cv, 0.0)
    End Function

    ''' <summary>The surface moved by distance along its own normal (Su x Sv, whatever the face orientation).</summary>
    Public Function Offset(distance As Double, tolerance As Double) As Surface
      If Not RhinoMath.IsValidDouble(distance) Then Return Nothing
      Return New DerivedSurface(Me, False, False, False, Domain(0), Domain(1), distance)
    End Function
  End Class

  ''' <summary>
  ''' S'(u, v) = X · (B(a, b) + d · N_B(a, b)), where (a, b) is (u, v) reversed and/or swapped into
  ''' the base B's parameters and X is a transform applied afterwards.
  ''' </summary>
  Friend NotInheritable Class DerivedSurface
    Inherits Surface

    Private ReadOnly m_base As Surface
    Private ReadOnly m_reverseU As Boolean, m_reverseV As Boolean, m_swap As Boolean
    Private ReadOnly m_domainU As Interval, m_domainV As Interval
    Private ReadOnly m_distance As Double
    Private m_xform As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Identity

    Friend Sub New(base As Surface, reverseU As Boolean, reverseV As Boolean, swap As Boolean, domainU As Interval, domainV As Interval, distance As Double)
      ' A snapshot of the base, so later edits of the original do not move this surface.
      m_base = DirectCast(base.Duplicate(), Surface)
      m_reverseU = reverseU : m_reverseV = reverseV : m_swap = swap
      m_domainU = domainU : m_domainV = domainV : m_distance = distance
    End Sub

    Public Overrides Function Domain(direction As Integer) As Interval
      Return If(direction = 0, m_domainU, m_domainV)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      If m_reverseU Then u = m_domainU.T0 + m_domainU.T1 - u
      If m_reverseV Then v = m_domainV.T0 + m_domainV.T1 - v
      If m_swap Then
        Dim t As Double = u : u = v : v = t
      End If
      Dim p As Point3d = m_base.PointAt(u, v)
      If m_distance <> 0.0 Then p += m_base.RawNormalAt(u, v) * m_distance
      p.Transform(m_xform)
      Return p
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return MemberwiseClone()
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox(SampleGrid(32))
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      m_xform = xform * m_xform
      Return True
    End Function
  End Class
End Namespace
