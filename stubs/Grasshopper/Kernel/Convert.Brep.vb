' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to Breps and single-face surfaces.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    ''' <summary>Primary: a Brep (or a face, as a Brep of it). Secondary: a surface, box or bounding box made a Brep.</summary>
    Public Shared Function ToBrep(data As Object, ByRef value As Brep, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If conversion.HasFlag(GH_Conversion.Primary) Then
        If TypeOf data Is BrepFace Then
          value = DirectCast(data, BrepFace).DuplicateFace(False)
          Return True
        End If
        If TypeOf data Is Brep Then
          value = DirectCast(data, Brep).DuplicateBrep()
          Return True
        End If
      End If
      If Not conversion.HasFlag(GH_Conversion.Secondary) Then Return False
      Dim made As Brep = Nothing
      Select Case True
        Case TypeOf data Is BrepFace
          Return False
        Case TypeOf data Is Surface
          made = DirectCast(data, Surface).ToBrep()
        Case TypeOf data Is Box
          made = Brep.CreateFromBox(DirectCast(data, Box))
        Case TypeOf data Is BoundingBox
          made = Brep.CreateFromBox(DirectCast(data, BoundingBox))
      End Select
      If made Is Nothing Then Return False
      value = made
      Return True
    End Function

    Public Shared Function ToBrep_Primary(data As Object, ByRef value As Brep) As Boolean
      Return ToBrep(data, value, GH_Conversion.Primary)
    End Function

    Public Shared Function ToBrep_Secondary(data As Object, ByRef value As Brep) As Boolean
      Return ToBrep(data, value, GH_Conversion.Secondary)
    End Function

    ''' <summary>What a surface goo takes: a Brep of one face (a surface, a face, a one-face Brep, a sphere, cone or cylinder's surface; a box is not one).</summary>
    Friend Shared Function ToSurfaceBrep(data As Object, ByRef value As Brep) As Boolean
      data = Unwrap(data)
      Dim b As Brep = TryCast(data, Brep)
      If b IsNot Nothing Then
        If b.Faces.Count <> 1 Then Return False
        value = b.DuplicateBrep()
        Return True
      End If
      Select Case True
        Case TypeOf data Is Sphere
          data = DirectCast(data, Sphere).ToNurbsSurface()
        Case TypeOf data Is Cone
          data = DirectCast(data, Cone).ToRevSurface()
        Case TypeOf data Is Cylinder
          data = DirectCast(data, Cylinder).ToNurbsSurface()
      End Select
      If TypeOf data Is Surface Then
        value = Brep.CreateFromSurface(DirectCast(data, Surface))
        Return value IsNot Nothing
      End If
      Return False
    End Function

    Public Shared Function ToGHSurface(data As Object, conversion As GH_Conversion, ByRef value As GH_Surface) As Boolean
      Dim b As Brep = Nothing
      Dim d As Object = Unwrap(data)
      If conversion = GH_Conversion.Primary AndAlso TypeOf d IsNot Brep AndAlso TypeOf d IsNot BrepFace Then Return False
      If conversion = GH_Conversion.Secondary AndAlso (TypeOf d Is Brep OrElse TypeOf d Is BrepFace) Then Return False
      If Not ToSurfaceBrep(d, b) Then Return False
      value = New GH_Surface(b)
      Return True
    End Function
  End Class
End Namespace
