' Stand-in for RhinoCommon (host of Surface Components): the NURBS forms of Sphere and Cylinder, exact rational (quadratic
' circles of 9 control points); Cone and Cylinder as surfaces of revolution of a line.
Namespace Rhino.Geometry
  Friend Module RationalCircle
    ReadOnly W As Double = Math.Sqrt(0.5)
    ReadOnly Cx As Double() = {1, 1, 0, -1, -1, -1, 0, 1, 1}
    ReadOnly Cy As Double() = {0, 1, 1, 1, 0, -1, -1, -1, 0}
    ReadOnly Knots As Double() = {0, 0, 0, Math.PI / 2, Math.PI / 2, Math.PI, Math.PI, 1.5 * Math.PI, 1.5 * Math.PI, 2 * Math.PI, 2 * Math.PI, 2 * Math.PI}

    ''' <summary>Circle in u times a profile in v: control point (i, j) = origin + radial(j) (Cx X + Cy Y) + height(j) Z.</summary>
    Function Revolve(pl As Plane, radial As Double(), height As Double(), weights As Double(), degreeV As Integer, knotsV As Double()) As NurbsSurface
      Dim cv(8, radial.Length - 1) As Point3d, wt(8, radial.Length - 1) As Double
      For i As Integer = 0 To 8
        For j As Integer = 0 To radial.Length - 1
          cv(i, j) = pl.Origin + radial(j) * (Cx(i) * pl.XAxis + Cy(i) * pl.YAxis) + height(j) * pl.ZAxis
          wt(i, j) = If(i Mod 2 = 1, W, 1.0) * weights(j)
        Next
      Next
      Return New NurbsSurface(2, degreeV, CType(Knots.Clone(), Double()), knotsV, cv, wt)
    End Function
  End Module

  Partial Public Structure Sphere
    ''' <summary>u the longitude 0..2 pi, v the latitude -pi/2..pi/2.</summary>
    Public Function ToNurbsSurface() As NurbsSurface
      Dim r As Double = Radius, w As Double = Math.Sqrt(0.5), h As Double = Math.PI / 2
      Return RationalCircle.Revolve(EquatorialPlane, {0, r, r, r, 0}, {-r, -r, 0, r, r}, {1, w, 1, w, 1}, 2, {-h, -h, -h, 0, 0, h, h, h})
    End Function
  End Structure

  Partial Public Structure Cone
    ''' <summary>The line from the apex to the base circle turned about the plane's Z axis.</summary>
    Public Function ToRevSurface() As RevSurface
      Dim o As Point3d = Plane.Origin
      Return RevSurface.Create(New LineCurve(o, o + Radius * Plane.XAxis + Height * Plane.ZAxis), New Line(o, o + Plane.ZAxis))
    End Function
  End Structure

  Partial Public Structure Cylinder
    ''' <summary>u the angle, v the height from the lower to the higher of Height1 and Height2.</summary>
    Public Function ToNurbsSurface() As NurbsSurface
      Dim h0 As Double = Math.Min(Height1, Height2), h1 As Double = Math.Max(Height1, Height2)
      Return RationalCircle.Revolve(BasePlane, {Radius, Radius}, {h0, h1}, {1, 1}, 1, {h0, h0, h1, h1})
    End Function

    ''' <summary>The side line from Height1 to Height2 turned about the base plane's Z axis.</summary>
    Public Function ToRevSurface() As RevSurface
      Dim o As Point3d = BasePlane.Origin + Radius * BasePlane.XAxis
      Return RevSurface.Create(New LineCurve(o + Height1 * BasePlane.ZAxis, o + Height2 * BasePlane.ZAxis), New Line(BasePlane.Origin, BasePlane.Origin + BasePlane.ZAxis))
    End Function
  End Structure
End Namespace
