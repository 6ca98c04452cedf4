' Stand-in for Grasshopper (host of Surface Components): the goo interfaces and the value goo types with their casts.
Imports System.Drawing
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  Public Interface IGH_Goo
    Inherits GH_IO.Serialization.GH_ISerializable
    ReadOnly Property IsValid As Boolean
    ReadOnly Property IsValidWhyNot As String
    ReadOnly Property TypeName As String
    ReadOnly Property TypeDescription As String
    Function ToString() As String
    Function Duplicate() As IGH_Goo
    Function EmitProxy() As IGH_GooProxy
    Function CastFrom(source As Object) As Boolean
    Function CastTo(Of T)(ByRef target As T) As Boolean
    Function ScriptVariable() As Object
  End Interface

  ''' <summary>
  ''' Only the owning goo is exposed here; Grasshopper's IGH_GooProxy also has the members the
  ''' property grid uses to parse, show and construct a value.
  ''' </summary>
  Public Interface IGH_GooProxy
    ReadOnly Property ProxyOwner As IGH_Goo
  End Interface

  ''' <summary>A property-grid view of a goo value.</summary>
  Public MustInherit Class GH_GooProxy(Of T As IGH_Goo)
    Implements IGH_GooProxy

    Protected Sub New(owner As T)
      Me.Owner = owner
    End Sub

    Public Property Owner As T

    Public ReadOnly Property ProxyOwner As IGH_Goo Implements IGH_GooProxy.ProxyOwner
      Get
        Return Owner
      End Get
    End Property
  End Class

  ''' <summary>The coarse kind of a geometric goo.</summary>
  Public Enum GH_ObjectType
    None = 0
    Point = 1
    Vector = 2
    Curve = 3
    Brep = 4
    Mesh = 5
  End Enum

  Public Interface IGH_GeometricGoo
    Inherits IGH_Goo
    ReadOnly Property ObjectType As GH_ObjectType
    ReadOnly Property Boundingbox As BoundingBox
    Function DuplicateGeometry() As IGH_GeometricGoo
  End Interface

  ''' <summary>Base of the goo types: a value of T with casts to and from other types.</summary>
  Public MustInherit Class GH_Goo(Of T)
    Implements IGH_Goo

    Protected m_value As T

    Protected Sub New()
    End Sub

    Protected Sub New(value As T)
      m_value = value
    End Sub

    Public Overridable Property Value As T
      Get
        Return m_value
      End Get
      Set(v As T)
        m_value = v
      End Set
    End Property

    Public Overridable ReadOnly Property IsValid As Boolean Implements IGH_Goo.IsValid
      Get
        Return m_value IsNot Nothing
      End Get
    End Property

    Public Overridable ReadOnly Property IsValidWhyNot As String Implements IGH_Goo.IsValidWhyNot
      Get
        Return If(IsValid, String.Empty, "The " & TypeName & " is not valid.")
      End Get
    End Property

    Public MustOverride ReadOnly Property TypeName As String Implements IGH_Goo.TypeName
    Public MustOverride ReadOnly Property TypeDescription As String Implements IGH_Goo.TypeDescription
    Public MustOverride Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
    Public MustOverride Overrides Function ToString() As String Implements IGH_Goo.ToString

    Public Overridable Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function

    ''' <summary>Takes a value of T or the value of another goo of T.</summary>
    Public Overridable Function CastFrom(source As Object) As Boolean Implements IGH_Goo.CastFrom
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is T Then
        m_value = DirectCast(source, T)
        Return True
      End If
      Return False
    End Function

    ''' <summary>Gives the value where the target takes a T, or the goo itself.</summary>
    Public Overridable Function CastTo(Of Q)(ByRef target As Q) As Boolean Implements IGH_Goo.CastTo
      If TypeOf CObj(m_value) Is Q Then
        target = DirectCast(CObj(m_value), Q)
        Return True
      End If
      If TypeOf CObj(Me) Is Q Then
        target = DirectCast(CObj(Me), Q)
        Return True
      End If
      Return False
    End Function

    Public Overridable Function ScriptVariable() As Object Implements IGH_Goo.ScriptVariable
      Return m_value
    End Function

    ''' <summary>
    ''' Serialisation here writes and reads nothing and always reports success, and none of the goo
    ''' types here override it, whereas Grasshopper's value types such as GH_Number store their
    ''' value when written and restore it when read.
    ''' </summary>
    Public Overridable Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Write
      Return True
    End Function

    Public Overridable Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Read
      Return True
    End Function
  End Class

  ''' <summary>Base of the goo types that hold geometry.</summary>
  Public MustInherit Class GH_GeometricGoo(Of T)
    Inherits GH_Goo(Of T)
    Implements IGH_GeometricGoo

    Protected Sub New()
    End Sub

    Protected Sub New(value As T)
      MyBase.New(value)
    End Sub

    Public Property ReferenceID As Guid

    Public MustOverride ReadOnly Property ObjectType As GH_ObjectType Implements IGH_GeometricGoo.ObjectType
    Public MustOverride ReadOnly Property Boundingbox As BoundingBox Implements IGH_GeometricGoo.Boundingbox

    Public Function DuplicateGeometry() As IGH_GeometricGoo Implements IGH_GeometricGoo.DuplicateGeometry
      Return DirectCast(Duplicate(), IGH_GeometricGoo)
    End Function
  End Class

  ''' <summary>Number casts shared by the numeric goo types: numbers, integers, booleans and numeric text.</summary>
  Friend Module GH_NumberCast
    Friend Function ToNumber(source As Object, ByRef value As Double) As Boolean
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      Select Case True
        Case TypeOf source Is Double, TypeOf source Is Single, TypeOf source Is Integer, TypeOf source Is Long, TypeOf source Is Short, TypeOf source Is Decimal, TypeOf source Is [Enum]
          value = Convert.ToDouble(source)
          Return True
        Case TypeOf source Is Boolean
          value = If(CBool(source), 1.0, 0.0)
          Return True
        Case TypeOf source Is String
          Return Double.TryParse(CStr(source), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
      End Select
      Return False
    End Function
  End Module

  Partial Public Class GH_Number
    Inherits GH_Goo(Of Double)
    Public Sub New()
    End Sub
    Public Sub New(value As Double)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return Rhino.RhinoMath.IsValidDouble(m_value)
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Number"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A double precision floating point number"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Number(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return m_value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return ToNumber(source, m_value)
    End Function
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Integer) Then
        target = DirectCast(CObj(CInt(Math.Round(m_value))), Q)
        Return True
      End If
      If GetType(Q) Is GetType(GH_Integer) Then
        target = DirectCast(CObj(New GH_Integer(CInt(Math.Round(m_value)))), Q)
        Return True
      End If
      If GetType(Q) Is GetType(Boolean) Then
        target = DirectCast(CObj(m_value <> 0), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Integer
    Inherits GH_Goo(Of Integer)
    Public Sub New()
    End Sub
    Public Sub New(value As Integer)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Integer"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A 32-bit signed integer"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Integer(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return m_value.ToString()
    End Function
    ''' <summary>Numbers are rounded; text must be a number.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      Dim d As Double
      If Not ToNumber(source, d) OrElse Not Rhino.RhinoMath.IsValidDouble(d) Then Return False
      m_value = CInt(Math.Round(d))
      Return True
    End Function
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Double) Then
        target = DirectCast(CObj(CDbl(m_value)), Q)
        Return True
      End If
      If GetType(Q) Is GetType(GH_Number) Then
        target = DirectCast(CObj(New GH_Number(m_value)), Q)
        Return True
      End If
      If GetType(Q) Is GetType(Boolean) Then
        target = DirectCast(CObj(m_value <> 0), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Boolean
    Inherits GH_Goo(Of Boolean)
    Public Sub New()
    End Sub
    Public Sub New(value As Boolean)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Boolean"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A boolean value (True or False)"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Boolean(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return m_value.ToString()
    End Function
    ''' <summary>Numbers are True when not zero; text may be True/False or a number.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is String Then
        Dim b As Boolean
        If Boolean.TryParse(CStr(source), b) Then
          m_value = b
          Return True
        End If
      End If
      Dim d As Double
      If Not ToNumber(source, d) Then Return False
      m_value = d <> 0
      Return True
    End Function
  End Class

  Partial Public Class GH_String
    Inherits GH_Goo(Of String)
    Public Sub New()
    End Sub
    Public Sub New(value As String)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Text"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A text string"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_String(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return m_value
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ToString()
      If source Is Nothing Then Return False
      m_value = If(TypeOf source Is IFormattable, DirectCast(source, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture), source.ToString())
      Return True
    End Function
  End Class

  Partial Public Class GH_Colour
    Inherits GH_Goo(Of Color)
    Public Sub New()
    End Sub
    Public Sub New(value As Color)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Colour"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A colour (alpha, red, green, blue)"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Colour(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format("{0},{1},{2}", m_value.R, m_value.G, m_value.B)
    End Function
    ''' <summary>Also takes a grey value 0 to 255 and a colour name.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is String Then
        Dim c As Color = Color.FromName(CStr(source))
        If c.IsKnownColor Then
          m_value = c
          Return True
        End If
      End If
      Dim d As Double
      If TypeOf source IsNot String AndAlso ToNumber(source, d) Then
        Dim g As Integer = CInt(Math.Max(0, Math.Min(255, Math.Round(d))))
        m_value = Color.FromArgb(g, g, g)
        Return True
      End If
      Return False
    End Function
  End Class

  Partial Public Class GH_Interval
    Inherits GH_Goo(Of Interval)
    Public Sub New()
    End Sub
    Public Sub New(value As Interval)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Domain"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A numeric domain between two numbers"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Interval(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} To {1}", m_value.T0, m_value.T1)
    End Function
    ''' <summary>A single number gives the domain from zero to it.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      Dim d As Double
      If Not ToNumber(source, d) Then Return False
      m_value = New Interval(0, d)
      Return True
    End Function
  End Class

  Partial Public Class GH_Point
    Inherits GH_GeometricGoo(Of Point3d)
    Public Sub New()
      m_value = Point3d.Origin
    End Sub
    Public Sub New(value As Point3d)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Point"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A 3D point (x,y,z)"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Point
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return New BoundingBox(m_value, m_value)
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Point(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "{{{0}, {1}, {2}}}", m_value.X, m_value.Y, m_value.Z)
    End Function
    ''' <summary>Also takes a vector's tip and a plane's origin.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is Vector3d Then
        m_value = New Point3d(DirectCast(source, Vector3d))
        Return True
      End If
      If TypeOf source Is Plane Then
        m_value = DirectCast(source, Plane).Origin
        Return True
      End If
      Return False
    End Function
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Vector3d) Then
        target = DirectCast(CObj(New Vector3d(m_value)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Vector
    Inherits GH_GeometricGoo(Of Vector3d)
    Public Sub New()
      m_value = Vector3d.Zero
    End Sub
    Public Sub New(value As Vector3d)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Vector"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A 3D vector (x,y,z)"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Vector
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return New BoundingBox(Point3d.Origin, New Point3d(m_value))
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Vector(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "{{{0}, {1}, {2}}}", m_value.X, m_value.Y, m_value.Z)
    End Function
    ''' <summary>Also takes a point as the vector from the origin, and a plane's normal.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is Point3d Then
        m_value = New Vector3d(DirectCast(source, Point3d))
        Return True
      End If
      If TypeOf source Is Plane Then
        m_value = DirectCast(source, Plane).ZAxis
        Return True
      End If
      Return False
    End Function
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Point3d) Then
        target = DirectCast(CObj(New Point3d(m_value)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Plane
    Inherits GH_GeometricGoo(Of Plane)
    Public Sub New()
      m_value = Plane.WorldXY
    End Sub
    Public Sub New(value As Plane)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Plane"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A 3D plane (origin, x axis, y axis)"
      End Get
    End Property
    ''' <summary>A plane reports the point kind, like the host's.</summary>
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Point
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return New BoundingBox(m_value.Origin, m_value.Origin)
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Plane(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "O({0}, {1}, {2}) Z({3}, {4}, {5})", m_value.Origin.X, m_value.Origin.Y, m_value.Origin.Z, m_value.ZAxis.X, m_value.ZAxis.Y, m_value.ZAxis.Z)
    End Function
    ''' <summary>A point gives the world XY plane moved to it; a vector, the plane through the origin normal to it.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is Point3d Then
        m_value = New Plane(DirectCast(source, Point3d), Vector3d.ZAxis)
        Return True
      End If
      If TypeOf source Is Vector3d Then
        m_value = New Plane(Point3d.Origin, DirectCast(source, Vector3d))
        Return True
      End If
      Return False
    End Function
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Point3d) Then
        target = DirectCast(CObj(m_value.Origin), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
  End Class

  Partial Public Class GH_Line
    Inherits GH_GeometricGoo(Of Line)
    ''' <summary>
    ''' Only a Line, or a goo holding one, converts in here through the base cast, and only a Line
    ''' converts out; Grasshopper's GH_Line also converts linear curves in and converts out to a
    ''' curve.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(value As Line)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Line"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A straight line segment"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Curve
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return m_value.BoundingBox
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Line(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "Line (L:{0})", m_value.Length)
    End Function
  End Class

  Partial Public Class GH_Circle
    Inherits GH_GeometricGoo(Of Circle)
    Public Sub New()
    End Sub
    Public Sub New(value As Circle)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Circle"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A circle"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Curve
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return m_value.BoundingBox
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Circle(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "Circle (R:{0})", m_value.Radius)
    End Function
  End Class

  Partial Public Class GH_Rectangle
    Inherits GH_GeometricGoo(Of Rectangle3d)
    Public Sub New()
    End Sub
    Public Sub New(value As Rectangle3d)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Rectangle"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A rectangle"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Curve
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return m_value.BoundingBox
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Rectangle(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "Rectangle (W:{0} H:{1})", m_value.Width, m_value.Height)
    End Function
  End Class

  Partial Public Class GH_Box
    Inherits GH_GeometricGoo(Of Box)
    Public Sub New()
    End Sub
    Public Sub New(value As Box)
      MyBase.New(value)
    End Sub
    ''' <summary>A world-aligned box.</summary>
    Public Sub New(value As BoundingBox)
      MyBase.New(New Box(value))
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Box"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A box"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Brep
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return m_value.BoundingBox
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Box(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "Box (V:{0})", m_value.Volume)
    End Function
    ''' <summary>Where a Brep is asked for, the Brep of the box.</summary>
    Public Overrides Function CastTo(Of Q)(ByRef target As Q) As Boolean
      If GetType(Q) Is GetType(Brep) AndAlso m_value.IsValid Then
        target = DirectCast(CObj(Brep.CreateFromBox(m_value)), Q)
        Return True
      End If
      Return MyBase.CastTo(target)
    End Function
    ''' <summary>Also takes a bounding box as a world-aligned box.</summary>
    Public Overrides Function CastFrom(source As Object) As Boolean
      If MyBase.CastFrom(source) Then Return True
      If TypeOf source Is IGH_Goo Then source = DirectCast(source, IGH_Goo).ScriptVariable()
      If TypeOf source Is BoundingBox Then
        m_value = New Box(DirectCast(source, BoundingBox))
        Return True
      End If
      Return False
    End Function
  End Class
End Namespace
