' Stand-in for Grasshopper (host of Surface Components): IGH_DataAccess and the iteration over the inputs' branches and items.
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel
  Public Interface IGH_DataAccess
    ReadOnly Property Iteration As Integer
    Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean
    Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean
    Function GetDataTree(Of T As IGH_Goo)(index As Integer, ByRef tree As GH_Structure(Of T)) As Boolean
    Function SetData(index As Integer, data As Object) As Boolean
    Function SetDataList(index As Integer, data As IEnumerable) As Boolean
    Function SetDataTree(index As Integer, tree As IGH_Structure) As Boolean
    Function ParameterTargetPath(index As Integer) As GH_Path
  End Interface

  ''' <summary>
  ''' Branches are matched by index (the last branch of a shorter input repeats), items within a branch
  ''' longest-list (the last item of a shorter list repeats). List inputs get the whole branch, tree
  ''' inputs the whole tree. Outputs land under the path of the branch being solved; when the branch gives
  ''' more than one iteration, list-access outputs land under that path with the iteration's index in the branch appended.
  ''' </summary>
  Public Class GH_DataAccess
    Implements IGH_DataAccess

    Private ReadOnly _component As GH_Component
    Private _branchCount As Integer
    Private _branch As Integer
    Private _item As Integer
    Private _itemCount As Integer
    Private _iteration As Integer = -1
    Private _path As GH_Path

    Public Sub New(component As GH_Component)
      _component = component
    End Sub

    Private ReadOnly Property Inputs As List(Of IGH_Param)
      Get
        Return _component.Params.Input
      End Get
    End Property

    ''' <summary>False when a required input has no data; the component then does not solve, as in the host.</summary>
    Friend Function Prepare() As Boolean
      For Each p As IGH_Param In Inputs
        If p.VolatileDataCount = 0 AndAlso Not p.Optional Then
          _component.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("Input parameter {0} failed to collect data", p.NickName))
          Return False
        End If
      Next
      _branchCount = 1
      For Each p As IGH_Param In Inputs
        If p.Access <> GH_ParamAccess.tree Then _branchCount = Math.Max(_branchCount, p.VolatileData.PathCount)
      Next
      Reset()
      Return True
    End Function

    ''' <summary>Starts over at the first iteration.</summary>
    Friend Sub Reset()
      _branch = -1
      _item = 0
      _itemCount = 0
      _iteration = -1
    End Sub

    ''' <summary>Moves to the next item, or the next branch; False when all are done.</summary>
    Friend Function NextIteration() As Boolean
      _item += 1
      While _item >= _itemCount
        _branch += 1
        If _branch >= _branchCount Then Return False
        _item = 0
        _itemCount = 1
        _path = New GH_Path(0)
        Dim most As Integer = 0
        For Each p As IGH_Param In Inputs
          If p.Access = GH_ParamAccess.tree Then Continue For
          Dim tree As IGH_Structure = p.VolatileData
          If tree.PathCount > most Then
            most = tree.PathCount
            _path = tree.Paths(Math.Min(_branch, tree.PathCount - 1))
          End If
        Next
        For Each p As IGH_Param In Inputs
          If p.Access = GH_ParamAccess.item Then
            Dim items As IList = CurrentBranch(p)
            If items IsNot Nothing Then _itemCount = Math.Max(_itemCount, items.Count)
          End If
        Next
      End While
      _iteration += 1
      Return True
    End Function

    Private Function CurrentBranch(p As IGH_Param) As IList
      Dim tree As IGH_Structure = p.VolatileData
      If tree.PathCount = 0 Then Return Nothing
      Return tree.get_Branch(Math.Min(_branch, tree.PathCount - 1))
    End Function

    Public ReadOnly Property Iteration As Integer Implements IGH_DataAccess.Iteration
      Get
        Return _iteration
      End Get
    End Property

    ''' <summary>Casts one item to T: itself, its CastTo, or a new goo of T through CastFrom.</summary>
    Private Function Cast(Of T)(item As Object, ByRef destination As T) As Boolean
      If item Is Nothing Then Return False
      If TypeOf item Is T Then
        destination = DirectCast(item, T)
        Return True
      End If
      Dim goo As IGH_Goo = DirectCast(item, IGH_Goo)
      Dim target As T = Nothing
      If goo.CastTo(target) Then
        destination = target
        Return True
      End If
      If GetType(IGH_Goo).IsAssignableFrom(GetType(T)) AndAlso Not GetType(T).IsAbstract AndAlso Not GetType(T).IsInterface Then
        Dim wrapper As IGH_Goo = DirectCast(Activator.CreateInstance(GetType(T)), IGH_Goo)
        If wrapper.CastFrom(goo) Then
          destination = DirectCast(wrapper, T)
          Return True
        End If
      End If
      _component.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Invalid cast: {0} » {1}", goo.TypeName, GetType(T).Name))
      Return False
    End Function

    Public Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean Implements IGH_DataAccess.GetData
      Dim items As IList = CurrentBranch(Inputs(index))
      If items Is Nothing OrElse items.Count = 0 Then Return False
      Return Cast(items(Math.Min(_item, items.Count - 1)), destination)
    End Function

    ''' <summary>The whole branch; items that are null or fail the cast are left out.</summary>
    Public Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean Implements IGH_DataAccess.GetDataList
      Dim items As IList = CurrentBranch(Inputs(index))
      If items Is Nothing OrElse items.Count = 0 Then Return False
      For Each item As Object In items
        Dim value As T = Nothing
        If Cast(item, value) Then list.Add(value)
      Next
      Return True
    End Function

    Public Function GetDataTree(Of T As IGH_Goo)(index As Integer, ByRef tree As GH_Structure(Of T)) As Boolean Implements IGH_DataAccess.GetDataTree
      Dim source As IGH_Structure = Inputs(index).VolatileData
      tree = New GH_Structure(Of T)()
      For i As Integer = 0 To source.PathCount - 1
        Dim branch As List(Of T) = tree.EnsurePath(source.Paths(i))
        For Each item As Object In source.get_Branch(i)
          Dim value As T = Nothing
          If item Is Nothing OrElse Not Cast(item, value) Then value = Nothing
          branch.Add(value)
        Next
      Next
      Return True
    End Function

    ''' <summary>Where output index puts this iteration's data.</summary>
    Private Function OutputPath(index As Integer) As GH_Path
      Return If(_itemCount > 1 AndAlso _component.Params.Output(index).Access = GH_ParamAccess.list, _path.AppendElement(_item), _path)
    End Function

    Public Function SetData(index As Integer, data As Object) As Boolean Implements IGH_DataAccess.SetData
      Return _component.Params.Output(index).AddVolatileData(OutputPath(index), data)
    End Function

    Public Function SetDataList(index As Integer, data As IEnumerable) As Boolean Implements IGH_DataAccess.SetDataList
      Dim param As IGH_Param = _component.Params.Output(index)
      If data Is Nothing Then Return False
      Dim path As GH_Path = OutputPath(index)
      param.VolatileData.EnsureBranch(path)
      For Each item As Object In data
        param.AddVolatileData(path, item)
      Next
      Return True
    End Function

    Public Function SetDataTree(index As Integer, tree As IGH_Structure) As Boolean Implements IGH_DataAccess.SetDataTree
      Dim param As IGH_Param = _component.Params.Output(index)
      If tree Is Nothing Then Return False
      For i As Integer = 0 To tree.PathCount - 1
        param.VolatileData.EnsureBranch(tree.Paths(i))
        For Each item As Object In tree.get_Branch(i)
          param.AddVolatileData(tree.Paths(i), item)
        Next
      Next
      Return True
    End Function

    Public Function ParameterTargetPath(index As Integer) As GH_Path Implements IGH_DataAccess.ParameterTargetPath
      Return _path
    End Function
  End Class
End Namespace
