' Stand-in for Grasshopper (host of Surface Components): data paths and data trees.
Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel.Data
  ''' <summary>The address of a branch in a data tree, such as {0;2}.</summary>
  Public Class GH_Path
    Implements IComparable(Of GH_Path)

    Private ReadOnly _indices As Integer()

    Public Sub New(ParamArray indices As Integer())
      _indices = If(indices Is Nothing OrElse indices.Length = 0, New Integer() {0}, CType(indices.Clone(), Integer()))
    End Sub

    Public ReadOnly Property Indices As Integer()
      Get
        Return _indices
      End Get
    End Property

    Public ReadOnly Property Length As Integer
      Get
        Return _indices.Length
      End Get
    End Property

    Public Function AppendElement(index As Integer) As GH_Path
      Dim list As New List(Of Integer)(_indices)
      list.Add(index)
      Return New GH_Path(list.ToArray())
    End Function

    ''' <summary>The path without its first index: {0;3;5} gives {3;5}. A path of one index stays as it is.</summary>
    Public Function CullFirstElement() As GH_Path
      If _indices.Length <= 1 Then Return Me
      Return New GH_Path(_indices.Skip(1).ToArray())
    End Function

    Public Overrides Function ToString() As String
      Return "{" & String.Join(";", _indices) & "}"
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
      Dim other As GH_Path = TryCast(obj, GH_Path)
      Return other IsNot Nothing AndAlso other._indices.SequenceEqual(_indices)
    End Function

    Public Overrides Function GetHashCode() As Integer
      Return ToString().GetHashCode()
    End Function

    Public Function CompareTo(other As GH_Path) As Integer Implements IComparable(Of GH_Path).CompareTo
      For i As Integer = 0 To Math.Min(_indices.Length, other._indices.Length) - 1
        If _indices(i) <> other._indices(i) Then Return _indices(i).CompareTo(other._indices(i))
      Next
      Return _indices.Length.CompareTo(other._indices.Length)
    End Function
  End Class

  Public Interface IGH_StructureEnumerator
    Inherits IEnumerable(Of IGH_Goo)
  End Interface

  ''' <summary>What every data tree offers, whatever its item type.</summary>
  Public Interface IGH_Structure
    ReadOnly Property Paths As IList(Of GH_Path)
    ReadOnly Property PathCount As Integer
    ReadOnly Property DataCount As Integer
    Function get_Branch(index As Integer) As IList
    Function get_Branch(path As GH_Path) As IList
    Function AllData(skipNulls As Boolean) As IGH_StructureEnumerator
    Sub Clear()
    ''' <summary>Makes the branch at a path, empty, when it is missing.</summary>
    Sub EnsureBranch(path As GH_Path)
  End Interface

  Friend Class GH_StructureEnumerator
    Inherits List(Of IGH_Goo)
    Implements IGH_StructureEnumerator
    Public Sub New(items As IEnumerable(Of IGH_Goo))
      MyBase.New(items)
    End Sub
  End Class

  ''' <summary>A data tree: branches of items, each under a path, in the order they were made.</summary>
  Public Class GH_Structure(Of T As IGH_Goo)
    Implements IGH_Structure, IEnumerable(Of T)

    ''' <summary>
    ''' Branches stay in the order they were first made, unlike the host's data tree, which keeps
    ''' its paths sorted; a stub tree filled at {1} and then {0} lists {1} first.
    ''' </summary>
    Private ReadOnly _paths As New List(Of GH_Path)
    Private ReadOnly _branches As New List(Of List(Of T))

    Public ReadOnly Property Paths As IList(Of GH_Path) Implements IGH_Structure.Paths
      Get
        Return _paths.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property Branches As IList(Of List(Of T))
      Get
        Return _branches.AsReadOnly()
      End Get
    End Property

    Public Function Path(index As Integer) As GH_Path
      Return _paths(index)
    End Function

    ''' <summary>Takes a branch and its path out of the tree.</summary>
    Public Function RemovePath(path As GH_Path) As Boolean
      Dim index As Integer = _paths.IndexOf(path)
      If index < 0 Then Return False
      _paths.RemoveAt(index)
      _branches.RemoveAt(index)
      Return True
    End Function

    Public ReadOnly Property PathCount As Integer Implements IGH_Structure.PathCount
      Get
        Return _paths.Count
      End Get
    End Property

    Public ReadOnly Property DataCount As Integer Implements IGH_Structure.DataCount
      Get
        Return _branches.Sum(Function(b) b.Count)
      End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
      Get
        Return DataCount = 0
      End Get
    End Property

    ''' <summary>The branch at a path, made when it is missing.</summary>
    Public Function EnsurePath(path As GH_Path) As List(Of T)
      Dim index As Integer = _paths.IndexOf(path)
      If index >= 0 Then Return _branches(index)
      _paths.Add(path)
      Dim branch As New List(Of T)
      _branches.Add(branch)
      Return branch
    End Function

    Private Sub EnsureBranch(path As GH_Path) Implements IGH_Structure.EnsureBranch
      EnsurePath(path)
    End Sub

    Public Sub Append(data As T)
      Append(data, New GH_Path(0))
    End Sub

    Public Sub Append(data As T, path As GH_Path)
      EnsurePath(path).Add(data)
    End Sub

    Public Sub AppendRange(data As IEnumerable(Of T))
      AppendRange(data, New GH_Path(0))
    End Sub

    Public Sub AppendRange(data As IEnumerable(Of T), path As GH_Path)
      EnsurePath(path).AddRange(data)
    End Sub

    Public Sub Clear() Implements IGH_Structure.Clear
      _paths.Clear()
      _branches.Clear()
    End Sub

    Public ReadOnly Property Branch(index As Integer) As List(Of T)
      Get
        Return _branches(index)
      End Get
    End Property

    Public ReadOnly Property Branch(path As GH_Path) As List(Of T)
      Get
        Dim index As Integer = _paths.IndexOf(path)
        Return If(index < 0, Nothing, _branches(index))
      End Get
    End Property

    Private Function BranchByIndex(index As Integer) As IList Implements IGH_Structure.get_Branch
      Return _branches(index)
    End Function

    Private Function BranchByPath(path As GH_Path) As IList Implements IGH_Structure.get_Branch
      Return Branch(path)
    End Function

    ''' <summary>The item at an index counted over all branches in order.</summary>
    Public Function DataItem(index As Integer) As T
      For Each b In _branches
        If index < b.Count Then Return b(index)
        index -= b.Count
      Next
      Throw New ArgumentOutOfRangeException(NameOf(index))
    End Function

    Public Function AllData(skipNulls As Boolean) As IGH_StructureEnumerator Implements IGH_Structure.AllData
      Return New GH_StructureEnumerator(Me.Where(Function(item) Not skipNulls OrElse item IsNot Nothing).Cast(Of IGH_Goo)())
    End Function

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
      Return _branches.SelectMany(Function(b) b).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
  End Class
End Namespace
