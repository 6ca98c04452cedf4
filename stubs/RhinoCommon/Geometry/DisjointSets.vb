' Stand-in for RhinoCommon (host of Surface Components): disjoint sets over indices, which the groupings of polygons, faces and vertices share.
Namespace Rhino.Geometry
  Friend Class DisjointSets
    Private ReadOnly m_parent As Integer()

    Friend Sub New(count As Integer)
      m_parent = Enumerable.Range(0, count).ToArray()
    End Sub

    ''' <summary>The root of the set that holds i.</summary>
    Friend Function Find(i As Integer) As Integer
      While m_parent(i) <> i
        m_parent(i) = m_parent(m_parent(i)) : i = m_parent(i)
      End While
      Return i
    End Function

    ''' <summary>Puts the set that holds a under the root of the set that holds b.</summary>
    Friend Sub Union(a As Integer, b As Integer)
      m_parent(Find(a)) = Find(b)
    End Sub
  End Class
End Namespace
