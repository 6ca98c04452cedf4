' Stand-in for Grasshopper (host of Surface Components): GH_Convert, the casts between plain values, geometry and goo.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  ''' <summary>Primary: the value already is of the asked type. Secondary: it can be turned into it.</summary>
  <Flags>
  Public Enum GH_Conversion
    None = 0
    Primary = 1
    Secondary = 2
    Both = 3
  End Enum

  Partial Public Class GH_Convert
    Friend Shared Function Unwrap(data As Object) As Object
      Dim goo As IGH_Goo = TryCast(data, IGH_Goo)
      Return If(goo Is Nothing, data, goo.ScriptVariable())
    End Function

    ''' <summary>
    ''' The conversion argument is ignored: anything GH_Number.CastFrom accepts passes under any
    ''' flags. Grasshopper's GH_Convert limits Primary to values that already are numbers.
    ''' </summary>
    Public Shared Function ToDouble(data As Object, ByRef value As Double, conversion As GH_Conversion) As Boolean
      Dim number As New GH_Number()
      If Not number.CastFrom(data) Then Return False
      value = number.Value
      Return True
    End Function

    ''' <summary>
    ''' The conversion argument is ignored here too; GH_Integer.CastFrom alone decides.
    ''' </summary>
    Public Shared Function ToInt32(data As Object, ByRef value As Integer, conversion As GH_Conversion) As Boolean
      Dim int As New GH_Integer()
      If Not int.CastFrom(data) Then Return False
      value = int.Value
      Return True
    End Function

    Public Shared Function ToPoint3d(data As Object, ByRef value As Point3d, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Point3d AndAlso conversion.HasFlag(GH_Conversion.Primary) Then
        value = DirectCast(data, Point3d)
        Return True
      End If
      If Not conversion.HasFlag(GH_Conversion.Secondary) Then Return False
      Dim point As New GH_Point()
      If TypeOf data Is Point3d OrElse Not point.CastFrom(data) Then Return False
      value = point.Value
      Return True
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    ''' <summary>Wraps a plain value in the goo type that fits it, or Nothing.</summary>
    Public Shared Function ToGeometricGoo(data As Object) As IGH_GeometricGoo
      Select Case True
        Case data Is Nothing
          Return Nothing
        Case TypeOf data Is IGH_GeometricGoo
          Return DirectCast(data, IGH_GeometricGoo)
        Case TypeOf data Is Point3d
          Return New GH_Point(DirectCast(data, Point3d))
        Case TypeOf data Is Vector3d
          Return New GH_Vector(DirectCast(data, Vector3d))
        Case TypeOf data Is Plane
          Return New GH_Plane(DirectCast(data, Plane))
        Case TypeOf data Is Line
          Return New GH_Line(DirectCast(data, Line))
        Case TypeOf data Is Circle
          Return New GH_Circle(DirectCast(data, Circle))
        Case TypeOf data Is Rectangle3d
          Return New GH_Rectangle(DirectCast(data, Rectangle3d))
        Case TypeOf data Is Box
          Return New GH_Box(DirectCast(data, Box))
        Case TypeOf data Is Curve
          Return New GH_Curve(DirectCast(data, Curve))
        Case TypeOf data Is Brep
          Return New GH_Brep(DirectCast(data, Brep))
        Case TypeOf data Is Surface
          Dim srf As New GH_Surface()
          Return If(srf.CastFrom(data), srf, Nothing)
        Case TypeOf data Is Mesh
          Return New GH_Mesh(DirectCast(data, Mesh))
      End Select
      Return Nothing
    End Function
  End Class
End Namespace
