' Evaluates a mesh at a face-based parameter and defines the data and parameter types that carry
' such a parameter between components. GH_MeshPoint stores a face index plus four weights,
' barycentric coordinates across the face corners; Mesh Closest Point builds one from a
' RhinoCommon MeshPoint. Component_MeshEvaluate reads it back through a GH_MeshPointParameter
' input and hands the index and weights to PointAt, NormalAt and ColorAt. GH_MeshPoint also
' converts to and from text and writes and reads its fields for storage, so each written form must
' keep matching its reader.
Imports System
Imports System.Drawing
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace MeshComponents
Public Class Component_MeshEvaluate
  Inherits GH_Component


  Public Sub New()
    MyBase.New("Mesh Eval", "MEval", "Evaluate a mesh at a given parameter", "Mesh", "Analysis")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.EvaluateMesh_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{B2DC090F-B022-4264-8889-87E22979336E}")
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to evaluate", GH_ParamAccess.item)
    Dim mppm As New GH_MeshPointParameter() With {
     .Name = "Parameter",
     .NickName = "P",
     .Description = "Mesh parameter for evaluation"}
    pManager.AddParameter(mppm)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddPointParameter("Point", "P", "Point at mesh parameter", GH_ParamAccess.item)
    pManager.AddVectorParameter("Normal", "N", "Normal vector at mesh parameter", GH_ParamAccess.item)
    pManager.AddColourParameter("Colour", "C", "Colour at mesh parameter", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    Dim param As GH_MeshPoint = Nothing
    If DA.GetData(0, mesh) AndAlso DA.GetData(1, param) Then
      ' param(0) to param(3) go through the default indexer T and are the four weights in corner
      ' order.
      Dim face_index As Integer = param.Index
      Dim u As Double = param(0)
      Dim v As Double = param(1)
      Dim w As Double = param(2)
      Dim a As Double = param(3)
      ' The index is checked against this mesh because a parameter can be wired to a different
      ' mesh than it came from; with 6 faces only 0 to 5 pass, and the -1 of a blank GH_MeshPoint
      ' is rejected.
      If face_index < 0 OrElse face_index >= mesh.Faces.Count Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Mesh parameter has an invalid face index")
        Return
      End If
      Dim p As Point3d
      Dim n As Vector3d
      Dim c As Color
      ' All three evaluations share one Try, so any exception, and the invalid point raised below,
      ' ends in a single error message with no outputs set.
      Try
        p = mesh.PointAt(face_index, u, v, w, a)
        n = mesh.NormalAt(face_index, u, v, w, a)
        c = mesh.ColorAt(face_index, u, v, w, a)
        If Not p.IsValid Then
          Throw New Exception("Mesh parameter is not valid")
        End If
      Catch e As Exception
        AddRuntimeMessage(GH_RuntimeMessageLevel.[Error], e.Message)
        Return
      End Try

      DA.SetData(0, p)
      DA.SetData(1, n)
      ' A Transparent colour is sent as Nothing, leaving the Colour output empty instead of
      ' carrying a transparent value.
      If c = Color.Transparent Then
        DA.SetData(2, Nothing)
      Else
        DA.SetData(2, c)
      End If
    End If
  End Sub
End Class

''' <summary>
''' Grasshopper data wrapper for a mesh parameter: a face index and four weights. Each instance has
''' its own weight array, and the copy constructor and Duplicate copy values, so changing a
''' duplicate does not reach the original.
''' </summary>
Public Class GH_MeshPoint
  Implements IGH_Goo

  Private m_faceIndex As Integer
  Private m_parameters As Double() = New Double(3) {}

  ''' <summary>
  ''' A blank mesh point: index -1 and NaN weights, which IsValid reports as invalid.
  ''' </summary>
  Public Sub New()
    Index = -1
    T(0) = Double.NaN
    T(1) = Double.NaN
    T(2) = Double.NaN
    T(3) = Double.NaN
  End Sub

  Public Sub New(mp As MeshPoint)
    If mp Is Nothing Then
      Throw New ArgumentNullException("mp")
    End If
    Index = mp.FaceIndex
    T(0) = mp.T(0)
    T(1) = mp.T(1)
    T(2) = mp.T(2)
    T(3) = mp.T(3)
  End Sub

  Public Sub New(other As GH_MeshPoint)
    If other Is Nothing Then
      Throw New ArgumentNullException("other")
    End If
    Index = other.Index
    T(0) = other.T(0)
    T(1) = other.T(1)
    T(2) = other.T(2)
    T(3) = other.T(3)
  End Sub

  Public Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
    Return New GH_MeshPoint(Me)
  End Function

  Public Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
    Return Nothing
  End Function

  Public Property Index As Integer
    Get
      Return m_faceIndex
    End Get
    Set(value As Integer)
      m_faceIndex = value
    End Set
  End Property

  ''' <summary>
  ''' Any index outside 0 to 3 throws IndexOutOfRangeException on both get and set; for example,
  ''' T(4) fails before the array is touched.
  ''' </summary>
  Default Public Property T(index As Integer) As Double
    Get
      If index < 0 Then
        Throw New IndexOutOfRangeException("index must be larger than or equal to zero")
      End If
      If index > 3 Then
        Throw New IndexOutOfRangeException("index must be smaller than or equal to three")
      End If
      Return m_parameters(index)
    End Get
    Set
      If index < 0 Then
        Throw New IndexOutOfRangeException("index must be larger than or equal to zero")
      End If
      If index > 3 Then
        Throw New IndexOutOfRangeException("index must be smaller than or equal to three")
      End If
      m_parameters(index) = value
    End Set
  End Property

  ''' <summary>
  ''' Valid only when the face index is non-negative and all four weights are valid doubles, so the
  ''' NaN weights of a blank instance fail. The index is not checked against any mesh here; Mesh
  ''' Eval does that.
  ''' </summary>
  Public ReadOnly Property IsValid As Boolean Implements IGH_Goo.IsValid
    Get
      If Index < 0 Then
        Return False
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(0)) Then
        Return False
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(1)) Then
        Return False
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(2)) Then
        Return False
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(3)) Then
        Return False
      End If
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Checks run in the same order as IsValid, and the message for the first failure is returned, or
  ''' Nothing when the value is valid.
  ''' </summary>
  Public ReadOnly Property IsValidWhyNot As String Implements IGH_Goo.IsValidWhyNot
    Get
      If Index < 0 Then
        Return "Invalid FaceIndex"
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(0)) Then
        Return "Invalid Barycentric coordniate [0]"
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(1)) Then
        Return "Invalid Barycentric coordniate [1]"
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(2)) Then
        Return "Invalid Barycentric coordniate [2]"
      End If
      If Not RhinoMath.IsValidDouble(m_parameters(3)) Then
        Return "Invalid Barycentric coordniate [3]"
      End If
      Return Nothing
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return ToString1()
  End Function

  ''' <summary>
  ''' The index is followed by the four weights in brackets, separated by semicolons, each with
  ''' three to six decimals: index 12 with weights 0.25, 0.75, 0, 0 gives
  ''' 12[0.250;0.750;0.000;0.000], and 0.1234567 prints as 0.123457.
  ''' </summary>
  Public Function ToString1() As String Implements IGH_Goo.ToString
    Return String.Format("{0}[{1:0.000###};{2:0.000###};{3:0.000###};{4:0.000###}]", Index, T(0), T(1), T(2), T(3))
  End Function

  Public ReadOnly Property TypeName As String Implements IGH_Goo.TypeName
    Get
      Return "Mesh Parameter"
    End Get
  End Property

  Public ReadOnly Property TypeDescription As String Implements IGH_Goo.TypeDescription
    Get
      Return "A barycentric coordinate on a mesh face"
    End Get
  End Property

  ''' <summary>
  ''' Parses the text form written by ToString1. Any exception raised while parsing is swallowed,
  ''' and the method returns False, as it does for an index or weight that is not a number.
  ''' </summary>
  Public Function CastFrom(source As Object) As Boolean Implements IGH_Goo.CastFrom
    ' Get string
    If source Is Nothing Then
      Return False
    End If
    Try
      Dim str As String = source.ToString()
      If Not String.IsNullOrEmpty(str) Then
        ' The pattern needs at least one character before the '[' and before each ';', and a ']'
        ' at the end, which is the layout ToString1 writes. Any source is turned into text first,
        ' so another GH_MeshPoint is copied this way with its weights rounded to six decimals.
        If str Like "*?[[]*?;*?;*?;*?]" Then
          Dim left_index As Integer = str.IndexOf("["c)
          Dim right_index As Integer = str.LastIndexOf("]"c)
          Dim face As Integer, weights(3) As Double
          If Not GH_Convert.ToInt32(str.Substring(0, left_index), face, GH_Conversion.Primary) Then Return False
          ' The text between the first '[' and the last ']' is split on ';' with empty entries
          ' dropped, so a doubled semicolon is not counted; any count other than four throws and
          ' ends as False in the Catch.
          Dim part = str.Substring(left_index + 1, right_index - left_index - 1)
          Dim coords As String() = part.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
          If coords Is Nothing Then
            Throw New InvalidCastException("Barycentric coordinates do not match")
          End If
          If coords.Length <> 4 Then
            Throw New InvalidCastException("Barycentric coordinates do not match")
          End If
          If Not GH_Convert.ToDouble(coords(0), weights(0), GH_Conversion.Primary) Then Return False
          If Not GH_Convert.ToDouble(coords(1), weights(1), GH_Conversion.Primary) Then Return False
          If Not GH_Convert.ToDouble(coords(2), weights(2), GH_Conversion.Primary) Then Return False
          If Not GH_Convert.ToDouble(coords(3), weights(3), GH_Conversion.Primary) Then Return False
          ' The fields change only once every part has been read.
          m_faceIndex = face
          m_parameters = weights
          Return True
        End If
      End If
    Catch
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Only the face index takes part: it is wrapped in a GH_Integer and that type's casts are used,
  ''' so a cast to a number yields the index and the weights are dropped.
  ''' </summary>
  Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
    Dim integer_goo = New GH_Integer(Index)
    Return integer_goo.CastTo(target)
  End Function

  Public Function ScriptVariable() As Object Implements IGH_Goo.ScriptVariable
    Return ToString()
  End Function

  ''' <summary>
  ''' The index is stored under FaceIndex and the weights as items 0 to 3 of the indexed key T; Read
  ''' must use the same keys and indices.
  ''' </summary>
  Public Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Write
    writer.SetInt32("FaceIndex", Index)
    writer.SetDouble("T", 0, T(0))
    writer.SetDouble("T", 1, T(1))
    writer.SetDouble("T", 2, T(2))
    writer.SetDouble("T", 3, T(3))
    Return True
  End Function

  Public Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Read
    Index = reader.GetInt32("FaceIndex")
    T(0) = reader.GetDouble("T", 0)
    T(1) = reader.GetDouble("T", 1)
    T(2) = reader.GetDouble("T", 2)
    T(3) = reader.GetDouble("T", 3)
    Return True
  End Function
End Class

''' <summary>
''' Grasshopper parameter holding GH_MeshPoint values; Mesh Eval uses it as an input and Mesh
''' Closest Point as an output. Its hidden exposure keeps it off the toolbar.
''' </summary>
Public Class GH_MeshPointParameter
  Inherits GH_Param(Of GH_MeshPoint)

  Public Sub New()
    MyBase.New(New GH_InstanceDescription("Mesh Point", "MPoint", "Contains a collection of mesh points", "Params", "Geometry"))
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.Parameter_MeshPoint_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{FA20FE95-5775-417b-92FF-B77C13CBF40C}")
    End Get
  End Property


End Class
End Namespace
