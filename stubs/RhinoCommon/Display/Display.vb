' Stand-in for RhinoCommon (host of Surface Components): views and the display pipeline. The pipeline is a recording renderer: it keeps each draw call it is given (what, where, colour, thickness, under which model transform) instead of drawing pixels.
' A viewport is a camera (location, target, up, lens angle, near and far distances, pixel size) with its perspective or parallel projection; parallel views show FrustumHeight model units across their height.
Imports System.Drawing
Imports Rhino.Geometry

Namespace Rhino.Display
  ''' <summary>One recorded draw call.</summary>
  Public Class DrawCall
    Public Sub New(kind As String, geometry As Object, box As BoundingBox, colour As Color, thickness As Integer, xform As Transform)
      Me.Kind = kind
      Me.Geometry = geometry
      Me.Colour = colour
      Me.Thickness = thickness
      Me.ModelTransform = xform
      Dim corners As New List(Of Point3d)
      For Each c As Point3d In box.GetCorners()
        c.Transform(xform)
        corners.Add(c)
      Next
      Me.Box = New BoundingBox(corners)
    End Sub
    ''' <summary>The name of the draw method, such as "DrawLine".</summary>
    Public ReadOnly Property Kind As String
    Public ReadOnly Property Geometry As Object
    ''' <summary>What is drawn, in world coordinates (the model transform applied).</summary>
    Public ReadOnly Property Box As BoundingBox
    Public ReadOnly Property Colour As Color
    Public ReadOnly Property Thickness As Integer
    Public ReadOnly Property ModelTransform As Transform
  End Class

  ''' <summary>Records the draw calls given to it.</summary>
  Public Class DisplayPipeline
    Private ReadOnly _calls As New List(Of DrawCall)
    Private ReadOnly _transforms As New Stack(Of Transform)

    Public ReadOnly Property Calls As IList(Of DrawCall)
      Get
        Return _calls.AsReadOnly()
      End Get
    End Property

    ''' <summary>The model transform in force: the product of those pushed, identity when none is.</summary>
    Public ReadOnly Property ModelTransform As Transform
      Get
        Return If(_transforms.Count = 0, Transform.Identity, _transforms.Peek())
      End Get
    End Property

    ''' <summary>How many model transforms are pushed and not yet popped.</summary>
    Public ReadOnly Property ModelTransformDepth As Integer
      Get
        Return _transforms.Count
      End Get
    End Property

    Public Sub PushModelTransform(xform As Transform)
      _transforms.Push(ModelTransform * xform)
    End Sub

    Public Sub PopModelTransform()
      If _transforms.Count > 0 Then _transforms.Pop()
    End Sub

    Private Sub Record(kind As String, geometry As Object, box As BoundingBox, colour As Color, thickness As Integer)
      _calls.Add(New DrawCall(kind, geometry, box, colour, thickness, ModelTransform))
    End Sub

    Public Sub DrawLine(from As Point3d, [to] As Point3d, color As Color, thickness As Integer)
      Record("DrawLine", New Line(from, [to]), New BoundingBox(New Point3d() {from, [to]}), color, thickness)
    End Sub

    Public Sub DrawCurve(curve As Curve, color As Color, thickness As Integer)
      Record("DrawCurve", curve, curve.GetBoundingBox(True), color, thickness)
    End Sub

    Public Sub DrawCircle(circle As Circle, color As Color, thickness As Integer)
      Record("DrawCircle", circle, circle.BoundingBox, color, thickness)
    End Sub

    ''' <summary>An arrow from the location along the direction; its box spans both ends.</summary>
    Public Sub DrawDirectionArrow(location As Point3d, direction As Vector3d, color As Color)
      Record("DrawDirectionArrow", New Line(location, direction), New BoundingBox(New Point3d() {location, location + direction}), color, 1)
    End Sub

    Public Sub Draw3dText(text As Text3d, color As Color)
      Record("Draw3dText", text.Text, text.BoundingBox, color, 1)
    End Sub

    ''' <summary>A mesh shaded with its own vertex colours.</summary>
    Public Sub DrawMeshFalseColors(mesh As Mesh)
      Record("DrawMeshFalseColors", mesh, mesh.GetBoundingBox(True), Color.Empty, 1)
    End Sub
  End Class

  ''' <summary>Text placed on a plane in the model.</summary>
  Public Class Text3d
    Implements IDisposable

    Public Sub New(text As String, plane As Plane, height As Double)
      Me.Text = text
      TextPlane = plane
      Me.Height = height
    End Sub

    Public Property Text As String
    Public Property TextPlane As Plane
    Public Property Height As Double

    ''' <summary>The box of the text's rectangle on its plane: one height tall, 0.6 height per character wide (a plain estimate of a sans-serif font's advance).</summary>
    Public ReadOnly Property BoundingBox As BoundingBox
      Get
        Dim w As Double = 0.6 * Height * Text.Length
        Return New BoundingBox(New Point3d() {TextPlane.PointAt(0, 0), TextPlane.PointAt(w, 0), TextPlane.PointAt(0, Height), TextPlane.PointAt(w, Height)})
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class

  ''' <summary>A camera looking from its location at its target, with a pixel size.</summary>
  Public Class RhinoViewport
    Public Sub New(location As Point3d, target As Point3d, perspective As Boolean)
      CameraLocation = location
      CameraTarget = target
      IsPerspectiveProjection = perspective
    End Sub

    Public Property CameraLocation As Point3d
    Public Property CameraTarget As Point3d
    Public Property CameraUp As Vector3d = Vector3d.ZAxis
    Public Property IsPerspectiveProjection As Boolean
    ''' <summary>The full vertical view angle of a perspective view, in radians.</summary>
    Public Property ViewAngle As Double = Math.PI / 4
    ''' <summary>The model units a parallel view shows across its height.</summary>
    Public Property FrustumHeight As Double = 20
    Public Property FrustumNear As Double = 0.1
    Public Property FrustumFar As Double = 1000
    Public Property Size As New Size(800, 600)

    ''' <summary>The camera's frame: X to the right, Y up on the screen, Z back toward the viewer.</summary>
    Private Function CameraFrame() As Plane
      Dim back As Vector3d = CameraLocation - CameraTarget
      back.Unitize()
      Dim up As Vector3d = CameraUp
      If Math.Abs(up * back) > 0.999 Then up = If(Math.Abs(back.Z) < 0.9, Vector3d.ZAxis, Vector3d.YAxis)
      Dim right As Vector3d = Vector3d.CrossProduct(up, back)
      Return New Plane(CameraLocation, right, Vector3d.CrossProduct(back, right))
    End Function

    ''' <summary>Half the height of the view, in model units, at a depth in front of the camera.</summary>
    Private Function HalfHeightAt(depth As Double) As Double
      Return If(IsPerspectiveProjection, depth * Math.Tan(ViewAngle / 2), FrustumHeight / 2)
    End Function

    ''' <summary>The near clipping plane, facing the viewer.</summary>
    Public Function GetFrustumNearPlane(ByRef plane As Plane) As Boolean
      Dim frame As Plane = CameraFrame()
      plane = New Plane(frame.Origin - FrustumNear * frame.ZAxis, frame.XAxis, frame.YAxis)
      Return True
    End Function

    ''' <summary>Screen pixels per model unit at a point.</summary>
    Public Function GetWorldToScreenScale(pointInFrustum As Point3d, ByRef pixelsPerUnit As Double) As Boolean
      Dim frame As Plane = CameraFrame()
      Dim depth As Double = -((pointInFrustum - frame.Origin) * frame.ZAxis)
      If IsPerspectiveProjection AndAlso depth <= 0 Then Return False
      pixelsPerUnit = (Size.Height / 2) / HalfHeightAt(depth)
      Return True
    End Function

    ''' <summary>The pixel a point shows at, from the top-left corner.</summary>
    Public Function WorldToClient(point As Point3d) As Point2d
      Dim frame As Plane = CameraFrame()
      Dim v As Vector3d = point - frame.Origin
      Dim depth As Double = -(v * frame.ZAxis)
      Dim scale As Double = (Size.Height / 2) / HalfHeightAt(If(IsPerspectiveProjection, Math.Max(depth, 1.0E-12), 1))
      Return New Point2d(Size.Width / 2 + (v * frame.XAxis) * scale, Size.Height / 2 - (v * frame.YAxis) * scale)
    End Function

    ''' <summary>The line of points that show at a pixel, from the far plane to the near plane.</summary>
    Public Function ClientToWorld(clientPoint As Point2d) As Line
      Dim frame As Plane = CameraFrame()
      Dim x As Double = (clientPoint.X - Size.Width / 2) / (Size.Height / 2)
      Dim y As Double = (Size.Height / 2 - clientPoint.Y) / (Size.Height / 2)
      Dim at = Function(depth As Double) frame.Origin + frame.XAxis * (x * HalfHeightAt(depth)) + frame.YAxis * (y * HalfHeightAt(depth)) - frame.ZAxis * depth
      Return New Line(at(FrustumFar), at(FrustumNear))
    End Function
  End Class
End Namespace

Namespace Rhino.DocObjects.Tables
  ''' <summary>The document's views. Redraw asks every view to draw again; the stand-in has no screen, so it counts the requests.</summary>
  Public Class ViewTable
    Public ReadOnly Property RedrawCount As Integer

    Public Sub Redraw()
      _RedrawCount += 1
    End Sub
  End Class
End Namespace

Namespace Rhino.Runtime
  ''' <summary>The base of RhinoCommon's objects that wrap native ones; disposing frees nothing here.</summary>
  Public MustInherit Class CommonObject
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class
End Namespace
