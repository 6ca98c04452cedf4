' Stand-in for RhinoCommon (host of Surface Components): the geometry base classes; each kind of geometry fills its own members.
Namespace Rhino.Geometry
  ''' <summary>Base of every piece of geometry.</summary>
  Public MustInherit Class GeometryBase
    Implements IDisposable

    Public MustOverride Function Duplicate() As GeometryBase
    Public MustOverride Function GetBoundingBox(accurate As Boolean) As BoundingBox
    Public MustOverride Function Transform(xform As Transform) As Boolean

    Public Overridable ReadOnly Property IsValid As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class

  Public MustInherit Class Curve
    Inherits GeometryBase
    Public Function DuplicateCurve() As Curve
      Return DirectCast(Duplicate(), Curve)
    End Function
  End Class

  Public MustInherit Class Surface
    Inherits GeometryBase
    Public Function DuplicateSurface() As Surface
      Return DirectCast(Duplicate(), Surface)
    End Function
  End Class

  Public MustInherit Class Brep
    Inherits GeometryBase
    Public Function DuplicateBrep() As Brep
      Return DirectCast(Duplicate(), Brep)
    End Function
  End Class

  Public MustInherit Class Mesh
    Inherits GeometryBase
    Public Function DuplicateMesh() As Mesh
      Return DirectCast(Duplicate(), Mesh)
    End Function
  End Class

  Public MustInherit Class BrepFace
    Inherits Surface
  End Class

  Public MustInherit Class PlaneSurface
    Inherits Surface
  End Class

  Public MustInherit Class Extrusion
    Inherits Surface
  End Class

  Public Class AreaMassProperties
  End Class

  Public Class VolumeMassProperties
  End Class

  Public Class MeshPoint
  End Class

  Public Enum LoftType
    Normal = 0
  End Enum
End Namespace

Namespace Rhino.Geometry.Intersect
  Public Class MeshIntersectionCache
  End Class
End Namespace

Namespace Rhino.Collections
  Public Class CurveList
  End Class
End Namespace

Namespace Rhino.Display
  Public Class RhinoViewport
  End Class

  Public Class DisplayPipeline
  End Class
End Namespace

Namespace Rhino
  ''' <summary>The document: its tolerances are the stand-in's settings.</summary>
  Public Class RhinoDoc
    Private Shared ReadOnly _active As New RhinoDoc()

    Public Shared ReadOnly Property ActiveDoc As RhinoDoc
      Get
        Return _active
      End Get
    End Property

    Public Property ModelAbsoluteTolerance As Double = 0.01
    Public Property ModelAngleToleranceRadians As Double = Math.PI / 180.0
    ''' <summary>The stand-in document's units are millimetres.</summary>
    Public Property ModelUnitSymbol As String = "mm"
  End Class
End Namespace
