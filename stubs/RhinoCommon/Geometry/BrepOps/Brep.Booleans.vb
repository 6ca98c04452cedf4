' Stand-in for RhinoCommon (host of Surface Components): solid booleans and splits of Breps by BSP-tree CSG on the faces' tessellation; results are Breps of planar faces.
' The tolerance is used to tell disjoint pieces apart; an open cutter acts as the half-spaces of its faces' planes, so it is taken to reach past the Brep it cuts.
Namespace Rhino.Geometry
  Partial Public Class Brep

    Public Shared Function CreateBooleanUnion(breps As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim acc As List(Of Point3d()) = UnionOf(breps)
      If acc Is Nothing Then Return New Brep() {}
      Return BrepOpsCore.Pieces(acc, tolerance).ToArray()
    End Function

    Public Shared Function CreateBooleanIntersection(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim a As List(Of Point3d()) = UnionOf(firstSet), b As List(Of Point3d()) = UnionOf(secondSet)
      If a Is Nothing OrElse b Is Nothing Then Return New Brep() {}
      Return BrepOpsCore.Pieces(BspCsg.Intersection(a, b), tolerance).ToArray()
    End Function

    Public Shared Function CreateBooleanIntersection(firstBrep As Brep, secondBrep As Brep, tolerance As Double) As Brep()
      Return CreateBooleanIntersection({firstBrep}, {secondBrep}, tolerance)
    End Function

    ''' <summary>Each Brep of the first set less all of the second set; a Brep the cutters miss comes back whole.</summary>
    Public Shared Function CreateBooleanDifference(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim b As List(Of Point3d()) = UnionOf(secondSet)
      Dim r As New List(Of Brep)
      For Each a As Brep In firstSet
        If a Is Nothing Then Continue For
        If b Is Nothing Then r.Add(a.DuplicateBrep()) : Continue For
        r.AddRange(BrepOpsCore.Pieces(BspCsg.Difference(BrepOpsCore.Polygons(a, BrepOpsCore.Divisions), b), tolerance))
      Next
      Return r.ToArray()
    End Function

    Public Shared Function CreateBooleanDifference(firstBrep As Brep, secondBrep As Brep, tolerance As Double) As Brep()
      Return CreateBooleanDifference({firstBrep}, {secondBrep}, tolerance)
    End Function

    ''' <summary>The faces cut where the cutter passes: the pieces outside the cutter, then those inside. Empty when the cutter misses.</summary>
    Public Function Split(cutter As Brep, intersectionTolerance As Double) As Brep()
      If cutter Is Nothing Then Return New Brep() {}
      Dim outside As List(Of Point3d()) = Nothing, inside As List(Of Point3d()) = Nothing
      BspCsg.Split(BrepOpsCore.Polygons(Me, BrepOpsCore.Divisions), BrepOpsCore.Polygons(cutter, BrepOpsCore.Divisions), outside, inside)
      If outside.Count = 0 OrElse inside.Count = 0 Then Return New Brep() {}
      Dim r As List(Of Brep) = BrepOpsCore.Pieces(outside, intersectionTolerance)
      r.AddRange(BrepOpsCore.Pieces(inside, intersectionTolerance))
      Return r.ToArray()
    End Function

    Private Shared Function UnionOf(breps As IEnumerable(Of Brep)) As List(Of Point3d())
      Dim acc As List(Of Point3d()) = Nothing
      If breps Is Nothing Then Return Nothing
      For Each b As Brep In breps
        If b Is Nothing Then Continue For
        Dim p As List(Of Point3d()) = BrepOpsCore.Polygons(b, BrepOpsCore.Divisions)
        acc = If(acc Is Nothing, p, BspCsg.Union(acc, p))
      Next
      Return acc
    End Function
  End Class
End Namespace
