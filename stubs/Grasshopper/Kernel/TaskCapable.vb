' Stand-in for Grasshopper (host of Surface Components): GH_TaskCapableComponent, which solves in two passes when tasks are on.
Imports System.Threading
Imports System.Threading.Tasks

Namespace Grasshopper.Kernel
  ''' <summary>
  ''' With tasks on, every iteration first runs with InPreSolve True, where the component queues a task
  ''' per iteration in TaskList; after all have finished, the iterations run again and GetSolveResults
  ''' hands back each iteration's result in order. With tasks off, there is one pass and no results.
  ''' </summary>
  Public MustInherit Class GH_TaskCapableComponent(Of T)
    Inherits GH_Component

    Private _resultIndex As Integer
    Private _cancel As New CancellationTokenSource()

    Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
      MyBase.New(name, nickname, description, category, subCategory)
    End Sub

    ''' <summary>The canvas's "Parallel Computing" switch; on by default.</summary>
    Public Property UseTasks As Boolean = True

    Protected Property InPreSolve As Boolean

    Protected Property TaskList As New List(Of Task(Of T))

    Protected ReadOnly Property CancelToken As CancellationToken
      Get
        Return _cancel.Token
      End Get
    End Property

    Friend Overrides Sub RunIterations(access As GH_DataAccess)
      TaskList.Clear()
      _resultIndex = 0
      If UseTasks Then
        InPreSolve = True
        MyBase.RunIterations(access)
        InPreSolve = False
        Dim pending As Task() = TaskList.Where(Function(t) t IsNot Nothing).ToArray()
        Try
          Task.WaitAll(pending)
        Catch ex As AggregateException
        End Try
        access.Reset()
      End If
      MyBase.RunIterations(access)
      TaskList.Clear()
    End Sub

    ''' <summary>The next iteration's task result; False when there is none, so the component computes it itself.</summary>
    Protected Function GetSolveResults(DA As IGH_DataAccess, ByRef result As T) As Boolean
      If _resultIndex >= TaskList.Count Then Return False
      Dim t As Task(Of T) = TaskList(_resultIndex)
      _resultIndex += 1
      If t Is Nothing OrElse t.Status <> TaskStatus.RanToCompletion Then Return False
      result = t.Result
      Return True
    End Function
  End Class
End Namespace
