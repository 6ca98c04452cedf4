' Stand-in for Grasshopper (host of Surface Components): the surface goo's members that surface utilities use (the cast to a surface, duplication, untrimming, point-in-trim).
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  Partial Public Class GH_Surface
    ''' <summary>Where a Surface is asked for, the face of a copy of the held Brep (so a flipped face keeps its flip).</summary>
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If m_value IsNot Nothing AndAlso m_value.Faces.Count > 0 AndAlso GetType(Q).IsAssignableFrom(GetType(BrepFace)) AndAlso Not GetType(Q).IsAssignableFrom(GetType(Brep)) Then
        target = DirectCast(CObj(m_value.DuplicateBrep().Faces(0)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function

    Public ReadOnly Property IsReferencedGeometry As Boolean
      Get
        Return ReferenceID <> Guid.Empty
      End Get
    End Property

    ''' <summary>A deep copy that keeps the reference id.</summary>
    Public Function DuplicateSurface() As GH_Surface
      Return New GH_Surface(DuplicateValue()) With {.ReferenceID = ReferenceID}
    End Function

    ''' <summary>Replaces the face by its whole underlying surface, keeping its orientation.</summary>
    Public Function Untrim() As Boolean
      Dim f As BrepFace = Face
      If f Is Nothing Then Return False
      Dim b As Brep = Brep.CreateFromSurface(f.UnderlyingSurface())
      If b Is Nothing Then Return False
      If f.OrientationIsReversed Then b.Flip()
      m_value = b
      Return True
    End Function

    ''' <summary>True when {u, v} lies inside the face's trims or on them.</summary>
    Public Function IsPointOnFace(u As Double, v As Double) As Boolean
      Dim f As BrepFace = Face
      Return f IsNot Nothing AndAlso f.IsPointOnFace(u, v) <> PointFaceRelation.Exterior
    End Function
  End Class
End Namespace
