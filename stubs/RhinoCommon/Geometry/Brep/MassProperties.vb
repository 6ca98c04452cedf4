' Stand-in for RhinoCommon (host of Surface Components): area and volume mass properties, on the faces' tessellation.
Namespace Rhino.Geometry
  Partial Public Class Surface
    ''' <summary>A Brep of one face on the whole surface.</summary>
    Public Function ToBrep() As Brep
      Return Brep.CreateFromSurface(Me)
    End Function
  End Class

  Public Class AreaMassProperties
  End Class

  Public Class VolumeMassProperties
  End Class
End Namespace
