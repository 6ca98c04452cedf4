' Stand-in for Grasshopper (host of Surface Components): GH_Component, its parameter server and managers, and the solve.
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  ''' <summary>
  ''' Grasshopper's IGH_PreviewArgs also carries wire colours, a shade material and meshing
  ''' parameters for the preview; this stub offers only the pipeline and the viewport.
  ''' </summary>
  Public Interface IGH_PreviewArgs
    ReadOnly Property Display As Rhino.Display.DisplayPipeline
    ReadOnly Property Viewport As Rhino.Display.RhinoViewport
  End Interface

  ''' <summary>What the canvas hands a preview: the pipeline to draw into and the viewport drawn for.</summary>
  Public Class GH_PreviewArgs
    Implements IGH_PreviewArgs
    Public Sub New(display As Rhino.Display.DisplayPipeline, viewport As Rhino.Display.RhinoViewport)
      _display = display
      _viewport = viewport
    End Sub
    Private ReadOnly _display As Rhino.Display.DisplayPipeline
    Private ReadOnly _viewport As Rhino.Display.RhinoViewport
    Public ReadOnly Property Display As Rhino.Display.DisplayPipeline Implements IGH_PreviewArgs.Display
      Get
        Return _display
      End Get
    End Property
    Public ReadOnly Property Viewport As Rhino.Display.RhinoViewport Implements IGH_PreviewArgs.Viewport
      Get
        Return _viewport
      End Get
    End Property
  End Class

  Public Interface IGH_PreviewObject
    Property Hidden As Boolean
    ReadOnly Property IsPreviewCapable As Boolean
    ReadOnly Property ClippingBox As BoundingBox
    Sub DrawViewportWires(args As IGH_PreviewArgs)
    Sub DrawViewportMeshes(args As IGH_PreviewArgs)
  End Interface

  Public Interface IGH_InitCodeAware
    Sub SetInitCode(code As String)
  End Interface

  Public Interface IGH_VariableParameterComponent
    Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean
    Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean
    Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param
    Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean
    Sub VariableParameterMaintenance()
  End Interface

  ''' <summary>The inputs and outputs of one component.</summary>
  Public Class GH_ComponentParamServer
    Private ReadOnly _owner As IGH_Component
    Private ReadOnly _input As New List(Of IGH_Param)
    Private ReadOnly _output As New List(Of IGH_Param)

    Public Sub New(owner As IGH_Component)
      _owner = owner
    End Sub

    Public ReadOnly Property Owner As IGH_Component
      Get
        Return _owner
      End Get
    End Property

    Public ReadOnly Property Input As List(Of IGH_Param)
      Get
        Return _input
      End Get
    End Property

    Public ReadOnly Property Output As List(Of IGH_Param)
      Get
        Return _output
      End Get
    End Property

    Public Function IndexOfInputParam(name As String) As Integer
      Return _input.FindIndex(Function(p) p.Name = name)
    End Function

    Public Function IndexOfOutputParam(name As String) As Integer
      Return _output.FindIndex(Function(p) p.Name = name)
    End Function

    Public Function RegisterInputParam(param As IGH_Param) As Boolean
      Return RegisterInputParam(param, _input.Count)
    End Function

    Public Function RegisterInputParam(param As IGH_Param, index As Integer) As Boolean
      param.Kind = GH_ParamKind.input
      param.Owner = _owner
      _input.Insert(index, param)
      Return True
    End Function

    Public Function RegisterOutputParam(param As IGH_Param) As Boolean
      Return RegisterOutputParam(param, _output.Count)
    End Function

    Public Function RegisterOutputParam(param As IGH_Param, index As Integer) As Boolean
      param.Kind = GH_ParamKind.output
      param.Owner = _owner
      _output.Insert(index, param)
      Return True
    End Function

    ''' <summary>Takes a parameter off the component and cuts its wires.</summary>
    Public Function UnregisterParameter(param As IGH_Param) As Boolean
      param.RemoveAllSources()
      For Each r As IGH_Param In param.Recipients.ToArray()
        r.RemoveSource(param)
      Next
      Return _input.Remove(param) OrElse _output.Remove(param)
    End Function

    ''' <summary>A new parameter of the same type with the same names, access and optional flag.</summary>
    Public Shared Function CreateDuplicate(param As IGH_Param) As IGH_Param
      Dim twin As IGH_Param = CType(Activator.CreateInstance(param.GetType()), IGH_Param)
      twin.Name = param.Name
      twin.NickName = param.NickName
      twin.Description = param.Description
      twin.Access = param.Access
      twin.Optional = param.Optional
      Return twin
    End Function
  End Class

  ''' <summary>A component: inputs, outputs and a SolveInstance run once per iteration.</summary>
  Public MustInherit Class GH_Component
    Inherits GH_ActiveObject
    Implements IGH_Component, IGH_PreviewObject

    Private ReadOnly _params As GH_ComponentParamServer

    Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
      MyBase.New(New GH_InstanceDescription(name, nickname, description, category, subCategory))
      _params = New GH_ComponentParamServer(Me)
      RegisterInputParams(New GH_InputParamManager(Me))
      RegisterOutputParams(New GH_OutputParamManager(Me))
    End Sub

    Public ReadOnly Property Params As GH_ComponentParamServer Implements IGH_Component.Params
      Get
        Return _params
      End Get
    End Property

    Public Property Message As String Implements IGH_Component.Message

    Public Shared ReadOnly Property DocumentTolerance As Double
      Get
        Return Rhino.RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
      End Get
    End Property

    Public Shared ReadOnly Property DocumentAngleTolerance As Double
      Get
        Return Rhino.RhinoDoc.ActiveDoc.ModelAngleToleranceRadians
      End Get
    End Property

    ''' <summary>Makes the init code (the text typed after the component's name) the persistent value of an input, when there is such an input and the text converts to its type.</summary>
    Protected Function AssignInitCodeToInputParameter(index As Integer, code As String) As Boolean
      If index < 0 OrElse index >= _params.Input.Count Then Return False
      Dim param As IGH_TextAssignable = TryCast(_params.Input(index), IGH_TextAssignable)
      Return param IsNot Nothing AndAlso param.AssignFromText(code)
    End Function

    ''' <summary>Saves the preview flag with the component.</summary>
    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False
      writer.SetBoolean("Hidden", Hidden)
      Return True
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim hide As Boolean
      If reader.TryGetBoolean("Hidden", hide) Then Hidden = hide
      Return MyBase.Read(reader)
    End Function

    Protected MustOverride Sub RegisterInputParams(pManager As GH_InputParamManager)
    Protected MustOverride Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    Protected MustOverride Sub SolveInstance(DA As IGH_DataAccess)

    Protected Overridable Sub BeforeSolveInstance()
    End Sub

    Protected Overridable Sub AfterSolveInstance()
    End Sub

    Protected Overridable Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
    End Sub

    Public Overrides Sub AppendAdditionalMenuItems(menu As ToolStripDropDown)
      ' Only the component's own items are appended here, whereas Grasshopper's GH_Component also
      ' adds its standard entries, such as preview, enable and bake, around them.
      AppendAdditionalComponentMenuItems(menu)
    End Sub

    Public Overrides Sub ClearData()
      MyBase.ClearData()
      For Each p As IGH_Param In _params.Input
        p.ClearData()
      Next
      For Each p As IGH_Param In _params.Output
        p.ClearData()
      Next
    End Sub

    Public Overrides Sub CollectData()
      For Each p As IGH_Param In _params.Input
        p.CollectData()
      Next
    End Sub

    ''' <summary>Runs the iterations over the collected inputs, as the host's solver does.</summary>
    Public Overrides Sub ComputeData()
      For Each p As IGH_Param In _params.Output
        p.ClearData()
      Next
      Dim access As New GH_DataAccess(Me)
      If Not access.Prepare() Then Return
      BeforeSolveInstance()
      RunIterations(access)
      AfterSolveInstance()
    End Sub

    Friend Overridable Sub RunIterations(access As GH_DataAccess)
      While access.NextIteration()
        Try
          SolveInstance(access)
        Catch ex As Exception
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
        End Try
      End While
    End Sub

    Public Property Hidden As Boolean Implements IGH_PreviewObject.Hidden

    Public Overridable ReadOnly Property IsPreviewCapable As Boolean Implements IGH_PreviewObject.IsPreviewCapable
      Get
        Return _params.Output.Any(Function(p) GetType(IGH_GeometricGoo).IsAssignableFrom(p.Type))
      End Get
    End Property

    ''' <summary>The box of the geometry in the outputs, which is what the component previews.</summary>
    Public Overridable ReadOnly Property ClippingBox As BoundingBox Implements IGH_PreviewObject.ClippingBox
      Get
        Dim box As BoundingBox = BoundingBox.Empty
        For Each p As IGH_Param In _params.Output
          For Each goo As IGH_Goo In p.VolatileData.AllData(True)
            Dim geometry As IGH_GeometricGoo = TryCast(goo, IGH_GeometricGoo)
            If geometry IsNot Nothing Then box.Union(geometry.Boundingbox)
          Next
        Next
        Return box
      End Get
    End Property

    Public Overridable Sub DrawViewportWires(args As IGH_PreviewArgs) Implements IGH_PreviewObject.DrawViewportWires
      For Each p As IGH_Param In _params.Output
        Dim preview As IGH_PreviewObject = TryCast(p, IGH_PreviewObject)
        If preview IsNot Nothing Then preview.DrawViewportWires(args)
      Next
    End Sub

    Public Overridable Sub DrawViewportMeshes(args As IGH_PreviewArgs) Implements IGH_PreviewObject.DrawViewportMeshes
      For Each p As IGH_Param In _params.Output
        Dim preview As IGH_PreviewObject = TryCast(p, IGH_PreviewObject)
        If preview IsNot Nothing Then preview.DrawViewportMeshes(args)
      Next
    End Sub

    ''' <summary>Adds parameters to the inputs of a component.</summary>
    Public Class GH_InputParamManager
      Inherits GH_ParamManager
      Public Sub New(owner As GH_Component)
        MyBase.New(owner, GH_ParameterSide.Input)
      End Sub
    End Class

    ''' <summary>Adds parameters to the outputs of a component.</summary>
    Public Class GH_OutputParamManager
      Inherits GH_ParamManager
      Public Sub New(owner As GH_Component)
        MyBase.New(owner, GH_ParameterSide.Output)
      End Sub
    End Class
  End Class

  ''' <summary>What the input and output managers share: each Add makes a parameter and registers it.</summary>
  Partial Public MustInherit Class GH_ParamManager
    Private ReadOnly _owner As GH_Component
    Private ReadOnly _side As GH_ParameterSide

    Protected Sub New(owner As GH_Component, side As GH_ParameterSide)
      _owner = owner
      _side = side
    End Sub

    Private ReadOnly Property List As List(Of IGH_Param)
      Get
        Return If(_side = GH_ParameterSide.Input, _owner.Params.Input, _owner.Params.Output)
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As IGH_Param
      Get
        Return List(index)
      End Get
    End Property

    Public ReadOnly Property Param(index As Integer) As IGH_Param
      Get
        Return List(index)
      End Get
    End Property

    Public ReadOnly Property ParamCount As Integer
      Get
        Return List.Count
      End Get
    End Property

    Public Sub HideParameter(index As Integer)
      Dim preview As IGH_PreviewObject = TryCast(List(index), IGH_PreviewObject)
      If preview IsNot Nothing Then preview.Hidden = True
    End Sub

    Public Function AddParameter(param As IGH_Param) As Integer
      If _side = GH_ParameterSide.Input Then _owner.Params.RegisterInputParam(param) Else _owner.Params.RegisterOutputParam(param)
      Return List.Count - 1
    End Function

    Public Function AddParameter(param As IGH_Param, name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      param.Name = name
      param.NickName = nickname
      param.Description = description
      param.Access = access
      Return AddParameter(param)
    End Function

    Private Function Add(Of TGoo As {Class, IGH_Goo})(param As GH_PersistentParam(Of TGoo), name As String, nickname As String, description As String, access As GH_ParamAccess, defaults As IEnumerable) As Integer
      Dim index As Integer = AddParameter(param, name, nickname, description, access)
      If defaults IsNot Nothing Then
        For Each value As Object In defaults
          param.SetPersistentValue(value)
        Next
      End If
      Return index
    End Function

    Private Function Add(param As IGH_Param, name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return AddParameter(param, name, nickname, description, access)
    End Function

    Public Function AddNumberParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Number(), name, nickname, description, access)
    End Function
    Public Function AddNumberParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Double) As Integer
      Return Add(New Param_Number(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddAngleParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Number() With {.AngleParameter = True}, name, nickname, description, access)
    End Function
    Public Function AddAngleParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Double) As Integer
      Return Add(New Param_Number() With {.AngleParameter = True}, name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddIntegerParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Integer(), name, nickname, description, access)
    End Function
    Public Function AddIntegerParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Integer) As Integer
      Return Add(New Param_Integer(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddBooleanParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Boolean(), name, nickname, description, access)
    End Function
    Public Function AddBooleanParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Boolean) As Integer
      Return Add(New Param_Boolean(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddPointParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Point(), name, nickname, description, access)
    End Function
    Public Function AddPointParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Point3d) As Integer
      Return Add(New Param_Point(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddVectorParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Vector(), name, nickname, description, access)
    End Function
    Public Function AddVectorParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Vector3d) As Integer
      Return Add(New Param_Vector(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddPlaneParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Plane(), name, nickname, description, access)
    End Function
    Public Function AddPlaneParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Plane) As Integer
      Return Add(New Param_Plane(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddIntervalParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Interval(), name, nickname, description, access)
    End Function
    Public Function AddIntervalParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As Interval) As Integer
      Return Add(New Param_Interval(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddBoxParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Box(), name, nickname, description, access)
    End Function
    Public Function AddLineParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Line(), name, nickname, description, access)
    End Function
    Public Function AddCircleParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Circle(), name, nickname, description, access)
    End Function
    Public Function AddColourParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Colour(), name, nickname, description, access)
    End Function
    Public Function AddColourParameter(name As String, nickname As String, description As String, access As GH_ParamAccess, [default] As System.Drawing.Color) As Integer
      Return Add(New Param_Colour(), name, nickname, description, access, New Object() {[default]})
    End Function
    Public Function AddCurveParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Curve(), name, nickname, description, access)
    End Function
    Public Function AddSurfaceParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Surface(), name, nickname, description, access)
    End Function
    Public Function AddBrepParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Brep(), name, nickname, description, access)
    End Function
    Public Function AddMeshParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Mesh(), name, nickname, description, access)
    End Function
    Public Function AddGeometryParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_Geometry(), name, nickname, description, access)
    End Function
  End Class
End Namespace
