' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to curves and lines, and the curve casts of GH_Curve, GH_Line and GH_Circle.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    ''' <summary>Primary: the data is a curve. Secondary: a line, circle, polyline or rectangle made into its curve.</summary>
    Public Shared Function ToCurve(data As Object, ByRef value As Curve, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Curve Then
        If Not conversion.HasFlag(GH_Conversion.Primary) Then Return False
        value = DirectCast(data, Curve).DuplicateCurve()
        Return True
      End If
      If Not conversion.HasFlag(GH_Conversion.Secondary) Then Return False
      Select Case True
        Case TypeOf data Is Line
          value = New LineCurve(DirectCast(data, Line))
        Case TypeOf data Is Circle
          value = New ArcCurve(DirectCast(data, Circle))
        Case TypeOf data Is Polyline
          value = New PolylineCurve(DirectCast(data, Polyline))
        Case TypeOf data Is Rectangle3d
          value = New PolylineCurve(DirectCast(data, Rectangle3d).ToPolyline())
        Case Else
          Return False
      End Select
      Return True
    End Function

    Public Shared Function ToCurve_Primary(data As Object, ByRef value As Curve) As Boolean
      Return ToCurve(data, value, GH_Conversion.Primary)
    End Function

    Public Shared Function ToCurve_Secondary(data As Object, ByRef value As Curve) As Boolean
      Return ToCurve(data, value, GH_Conversion.Secondary)
    End Function

    ''' <summary>Primary: the data is a line. Secondary: a curve that is straight between its ends.</summary>
    Public Shared Function ToLine(data As Object, ByRef value As Line, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Line Then
        If Not conversion.HasFlag(GH_Conversion.Primary) Then Return False
        value = DirectCast(data, Line)
        Return True
      End If
      Dim crv As Curve = TryCast(data, Curve)
      If crv Is Nothing OrElse Not conversion.HasFlag(GH_Conversion.Secondary) Then Return False
      If Not crv.IsLinear(0.01) Then Return False
      value = New Line(crv.PointAtStart, crv.PointAtEnd)
      Return True
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel.Types
  Partial Public Class GH_Curve
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If m_value IsNot Nothing AndAlso GetType(Q) Is GetType(Line) Then
        Dim ln As Line
        If Not GH_Convert.ToLine(m_value, ln, GH_Conversion.Secondary) Then Return False
        target = DirectCast(CObj(ln), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Line
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return GH_Convert.ToLine(source, m_value, GH_Conversion.Both)
    End Function

    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Curve) OrElse GetType(Q) Is GetType(GH_Curve) Then
        Dim crv As New LineCurve(m_value)
        target = DirectCast(If(GetType(Q) Is GetType(Curve), CObj(crv), New GH_Curve(crv)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Circle
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Curve) OrElse GetType(Q) Is GetType(GH_Curve) Then
        Dim crv As New ArcCurve(m_value)
        target = DirectCast(If(GetType(Q) Is GetType(Curve), CObj(crv), New GH_Curve(crv)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class
End Namespace
