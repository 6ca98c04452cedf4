' Holds the settings for a Rhino surface loft as Grasshopper data, so they can pass through
' parameters and be edited, copied and saved. The public properties plus the protected ends field
' make up the whole state. IsValid and IsValidWhyNot check it, Set and the copy constructor copy
' it, and Write and Read store it under fixed keys. The nested proxy exposes the settings to a
' property editor, mapping its own enums onto the Rhino ones and clamping numeric input.
Imports System.ComponentModel
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports GH_IO.Serialization
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class LoftOptions
    Implements IGH_Goo

    Public ReadOnly Property IsValid As Boolean Implements IGH_Goo.IsValid
      Get
        ' Three rules make options invalid: a rebuild fit with fewer than two control points, a
        ' refit fit with a negative tolerance, and the Developable type. The count and tolerance
        ' only matter for the fit that uses them, so a rebuild count of 0 is accepted while
        ' LoftFit is None.
        If (LoftFit = LoftSimplify.Rebuild AndAlso RebuildCount <= 1) Then
          Return False
        ElseIf (LoftFit = LoftSimplify.Refit AndAlso RefitTolerance < 0.0) Then
          Return False
        ElseIf (LoftType = LoftType.Developable) Then
          Return False
        End If
        Return True
      End Get
    End Property

    Public ReadOnly Property IsValidWhyNot As String Implements IGH_Goo.IsValidWhyNot
      Get
        ' These checks repeat IsValid in the same order, so a new rule must be added to both for
        ' the message to match.
        If (IsValid) Then Return String.Empty
        If (LoftFit = LoftSimplify.Rebuild AndAlso RebuildCount <= 1) Then
          Return "The rebuild count is too low."
        ElseIf (LoftFit = LoftSimplify.Refit AndAlso RefitTolerance < 0.0) Then
          Return "The refit tolerance is too low."
        ElseIf (LoftType = LoftType.Developable) Then
          Return "Developable is no longer a valid loft type."
        End If
        Return "These loft settings are not valid, but I don't know why."
      End Get
    End Property

    Public ReadOnly Property TypeDescription As String Implements IGH_Goo.TypeDescription
      Get
        Return "Rhino Surface Loft Options"
      End Get
    End Property

    Public ReadOnly Property TypeName As String Implements IGH_Goo.TypeName
      Get
        Return "Loft Options"
      End Get
    End Property

    Public Sub New()
      ClosedLoft = False
      AdjustSeams = False
      ' These defaults pass IsValid: no fit, Normal type, and a count and tolerance that stay
      ' valid if the fit mode is switched.
      RebuildCount = 10
      RefitTolerance = 0.01
      LoftType = LoftType.Normal
      m_ends = LoftEnds.NoEnds
      LoftFit = LoftSimplify.None
    End Sub

    ''' <summary>
    ''' This constructor does not run the parameterless one, so passing Nothing leaves every field
    ''' at its type default (False, 0, 0.0 and the zero enum values) instead of the defaults above.
    ''' </summary>
    Public Sub New(ByVal iargs As LoftOptions)
      [Set](iargs)
    End Sub

    Public Sub [Set](ByVal [in] As LoftOptions)
      If ([in] Is Nothing) Then Return
      ClosedLoft = [in].ClosedLoft
      AdjustSeams = [in].AdjustSeams

      RebuildCount = [in].RebuildCount
      RefitTolerance = [in].RefitTolerance
      LoftType = [in].LoftType

      ' m_ends has no public accessor; it is copied here and serialized so it survives duplication
      ' and saving.
      m_ends = [in].m_ends
      LoftFit = [in].LoftFit
    End Sub

    Public Function ScriptVariable() As Object Implements IGH_Goo.ScriptVariable
      ' Edits to the returned copy do not reach this instance, since every field is a value type.
      Return DuplicateLoftOptions()
    End Function

    Public Function CastFrom(source As Object) As Boolean Implements IGH_Goo.CastFrom
      ' No conversions are supported in either direction.
      Return False
    End Function

    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function

    Public Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
      Return DuplicateLoftOptions()
    End Function

    Public Function DuplicateLoftOptions() As LoftOptions
      Return New LoftOptions(Me)
    End Function

    Public Overrides Function ToString() As String Implements IGH_Goo.ToString
      ' Each part carries its own leading space: a Tight closed loft rebuilt with 10 points prints
      ' " Tight Closed Loft {Rebuild: 10}", while the Normal type with no fit prints " Loft",
      ' since Normal adds no word.
      Dim txt As String = String.Empty
      Select Case (LoftFit)
        Case LoftSimplify.None
        Case LoftSimplify.Rebuild
          txt = String.Format(" {{Rebuild: {0}}}", RebuildCount)
        Case LoftSimplify.Refit
          txt = String.Format(" {{Refit: {0}{1}}}", RefitTolerance, GH_Format.RhinoUnitSymbol())
      End Select

      Dim type As String = String.Empty
      Select Case (LoftType)
        Case LoftType.Loose
          type = " Loose"
        Case LoftType.Tight
          type = " Tight"
        Case LoftType.Uniform
          type = " Uniform"
        Case LoftType.Developable
          type = " Developable (invalid)"
        Case LoftType.Straight
          type = " Straight"
      End Select

      Dim clss As String = String.Empty
      If (ClosedLoft) Then clss = " Closed"

      Return String.Format("{0}{1} Loft{2}", type, clss, txt)

    End Function

    ''' <summary>
    ''' These properties take any value; invalid combinations are only detected by IsValid.
    ''' </summary>
    Public Property AdjustSeams As Boolean
    Public Property ClosedLoft As Boolean
    Public Property RebuildCount As Integer
    Public Property RefitTolerance As Double
    Public Property LoftType As LoftType
    Public Property LoftFit As LoftSimplify

    Public Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return New GH_LoftOptionsProxy(Me)
    End Function

    Protected m_ends As LoftEnds

    ''' <summary>
    ''' The proxy wraps an owner instance and writes edits straight into it; the Category and
    ''' Description attributes decide how a property grid groups and labels each entry.
    ''' </summary>
    Public Class GH_LoftOptionsProxy
      Inherits GH_GooProxy(Of LoftOptions)

      Public Sub New(nOwner As LoftOptions)
        MyBase.New(nOwner)
      End Sub

      <Category("Properties")>
      <Description("If True, the loft will be closed")>
      Public Property Closed As Boolean
        Get
          Return MyBase.Owner.ClosedLoft
        End Get
        Set(value As Boolean)
          MyBase.Owner.ClosedLoft = value
        End Set
      End Property

      <Category("Properties")>
      <Description("If True, closed input curves will be adjusted so their seams match up")>
      Public Property Adjust As Boolean
        Get
          Return MyBase.Owner.AdjustSeams
        End Get
        Set(value As Boolean)
          MyBase.Owner.AdjustSeams = value
        End Set
      End Property

      <Category("Properties")>
      <Description("Specifies the type of loft")>
      Public Property Type As ProxyType
        Get
          ' A LoftType outside the listed cases is shown as Normal.
          Select Case (MyBase.Owner.LoftType)
            Case LoftType.Normal
              Return ProxyType.Normal
            Case LoftType.Loose
              Return ProxyType.Loose
            Case LoftType.Tight
              Return ProxyType.Tight
            Case LoftType.Uniform
              Return ProxyType.Uniform
            Case LoftType.Straight
              Return ProxyType.Straight
            Case LoftType.Developable
              Return ProxyType.Developable
          End Select
          Return ProxyType.Normal
        End Get
        Set(value As ProxyType)
          Select Case (value)
            ' Developable can still be chosen here, after which IsValid reports the options
            ' invalid.
            Case ProxyType.Developable
              MyBase.Owner.LoftType = LoftType.Developable
            Case ProxyType.Loose
              MyBase.Owner.LoftType = LoftType.Loose
            Case ProxyType.Normal
              MyBase.Owner.LoftType = LoftType.Normal
            Case ProxyType.Straight
              MyBase.Owner.LoftType = LoftType.Straight
            Case ProxyType.Tight
              MyBase.Owner.LoftType = LoftType.Tight
            Case ProxyType.Uniform
              MyBase.Owner.LoftType = LoftType.Uniform
          End Select
        End Set
      End Property

      <Category("Fitting")>
      <Description("Specifies the fitting algorithm to use on the lofted surfaces")>
      Public Property Method As ProxyFitting
        Get
          Select Case (MyBase.Owner.LoftFit)
            Case LoftSimplify.None
              Return ProxyFitting.None
            Case LoftSimplify.Rebuild
              Return ProxyFitting.Rebuild
            Case LoftSimplify.Refit
              Return ProxyFitting.Refit
          End Select
          Return ProxyFitting.None
        End Get
        Set(value As ProxyFitting)
          Select Case (value)
            Case ProxyFitting.None
              MyBase.Owner.LoftFit = LoftSimplify.None
            Case ProxyFitting.Rebuild
              MyBase.Owner.LoftFit = LoftSimplify.Rebuild
            Case ProxyFitting.Refit
              MyBase.Owner.LoftFit = LoftSimplify.Refit
          End Select
        End Set
      End Property

      <Category("Fitting")>
      <Description("The number of control points used for rebuilding")>
      Public Property Rebuild As Integer
        Get
          Return MyBase.Owner.RebuildCount
        End Get
        Set(value As Integer)
          ' Values are clamped to 2 through 1000, so 1 becomes 2 and 5000 becomes 1000; the lower
          ' bound keeps the rebuild rule in IsValid satisfied.
          value = Math.Max(value, 2)
          value = Math.Min(value, 1000)
          MyBase.Owner.RebuildCount = value
        End Set
      End Property

      <Category("Fitting")>
      <Description("Tolerance used during refitting")>
      Public Property Refit As Double
        Get
          Return MyBase.Owner.RefitTolerance
        End Get
        Set(value As Double)
          ' A floor of 1e-8 stores tolerances entered as zero or negative as 1e-8, so the refit
          ' rule in IsValid cannot fail through this setter.
          value = Math.Max(value, 0.00000001)
          MyBase.Owner.RefitTolerance = value
        End Set
      End Property

      Public Enum ProxyType
        Normal
        Loose
        Tight
        Uniform
        Straight
        Developable
      End Enum

      Public Enum ProxyFitting
        None
        Rebuild
        Refit
      End Enum

    End Class

    ''' <summary>
    ''' Enums are stored as their integer values. Read must use the same keys, and saved data
    ''' depends on these key names.
    ''' </summary>
    Public Function Write(writer As GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Write
      Call writer.SetBoolean("Adjust", AdjustSeams)
      Call writer.SetBoolean("Closed", ClosedLoft)
      Call writer.SetInt32("Rebuild", RebuildCount)
      Call writer.SetDouble("Refit", RefitTolerance)
      Call writer.SetInt32("LoftType", LoftType)
      Call writer.SetInt32("LoftEnds", m_ends)
      Call writer.SetInt32("LoftSimp", LoftFit)
      Return True
    End Function

    Public Function Read(reader As GH_IReader) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Read
      AdjustSeams = reader.GetBoolean("Adjust")
      ClosedLoft = reader.GetBoolean("Closed")

      RebuildCount = reader.GetInt32("Rebuild")
      RefitTolerance = reader.GetDouble("Refit")
      ' Enum fields are restored by casting the integers stored by Write.
      LoftType = CType(reader.GetInt32("LoftType"), LoftType)

      m_ends = CType(reader.GetInt32("LoftEnds"), LoftEnds)
      LoftFit = CType(reader.GetInt32("LoftSimp"), LoftSimplify)
      Return True
    End Function

  End Class
End Namespace
