' Stand-in for RhinoCommon (host of Surface Components): Rectangle3d, a plane and two intervals along its X and Y.
Namespace Rhino.Geometry
  Public Structure Rectangle3d
    Public Property Plane As Plane
    Public Property X As Interval
    Public Property Y As Interval

    ''' <summary>Corner at the plane origin, X from 0 to width, Y from 0 to height.</summary>
    Public Sub New(plane As Plane, width As Double, height As Double)
      Me.Plane = plane : X = New Interval(0, width) : Y = New Interval(0, height)
    End Sub

    Public ReadOnly Property IsValid As Boolean
      Get
        Return Plane.IsValid AndAlso X.IsValid AndAlso Y.IsValid
      End Get
    End Property

    Public ReadOnly Property BoundingBox As BoundingBox
      Get
        Return New BoundingBox({Corner(0), Corner(1), Corner(2), Corner(3)})
      End Get
    End Property

    ''' <summary>Signed: negative when X decreases.</summary>
    Public ReadOnly Property Width As Double
      Get
        Return X.Length
      End Get
    End Property

    ''' <summary>Signed: negative when Y decreases.</summary>
    Public ReadOnly Property Height As Double
      Get
        Return Y.Length
      End Get
    End Property

    Public ReadOnly Property Center As Point3d
      Get
        Return Plane.PointAt(X.Mid, Y.Mid)
      End Get
    End Property

    ''' <summary>0: (X.T0, Y.T0), 1: (X.T1, Y.T0), 2: (X.T1, Y.T1), 3: (X.T0, Y.T1); Unset otherwise.</summary>
    Public Function Corner(index As Integer) As Point3d
      Select Case index
        Case 0 : Return Plane.PointAt(X.T0, Y.T0)
        Case 1 : Return Plane.PointAt(X.T1, Y.T0)
        Case 2 : Return Plane.PointAt(X.T1, Y.T1)
        Case 3 : Return Plane.PointAt(X.T0, Y.T1)
      End Select
      Return Point3d.Unset
    End Function

    ''' <summary>The four corners and the first again.</summary>
    Public Function ToPolyline() As Polyline
      Return New Polyline From {Corner(0), Corner(1), Corner(2), Corner(3), Corner(0)}
    End Function

    ''' <summary>Closest point on the filled rectangle, or only on its edges when includeInterior is False.</summary>
    Public Function ClosestPoint(point As Point3d, includeInterior As Boolean) As Point3d
      If includeInterior Then
        Dim s As Double, t As Double
        Plane.ClosestParameter(point, s, t)
        Return Plane.PointAt(Math.Max(X.Min, Math.Min(X.Max, s)), Math.Max(Y.Min, Math.Min(Y.Max, t)))
      End If
      Dim best As Point3d = Point3d.Unset
      For i As Integer = 0 To 3
        Dim c As Point3d = New Line(Corner(i), Corner((i + 1) Mod 4)).ClosestPoint(point, True)
        If i = 0 OrElse c.DistanceTo(point) < best.DistanceTo(point) Then best = c
      Next
      Return best
    End Function
  End Structure
End Namespace
