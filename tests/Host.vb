Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

''' <summary>Does the host's part in a test: places components in a document, feeds their inputs through wired parameters, solves, reads outputs.</summary>
Public Class Host
  Public ReadOnly Document As New GH_Document()

  Public Function Place(Of T As {IGH_Component, New})() As T
    Dim component As New T()
    Document.AddObject(component, False)
    Return component
  End Function

  ''' <summary>Wires a new parameter of the input's own type, holding the values, into input index.</summary>
  Public Function Feed(component As IGH_Component, index As Integer, ParamArray values As Object()) As IGH_Param
    Dim input As IGH_Param = component.Params.Input(index)
    Dim source As IGH_Param = GH_ComponentParamServer.CreateDuplicate(input)
    Dim setter = source.GetType().GetMethod("SetPersistentValue")
    For Each value As Object In values
      setter.Invoke(source, New Object() {value})
    Next
    Document.AddObject(source, False)
    input.AddSource(source)
    Return source
  End Function

  Public Sub Solve()
    Document.NewSolution(False)
  End Sub

  ''' <summary>The plain values in an output, in order over all branches.</summary>
  Public Shared Function Output(component As IGH_Component, index As Integer) As List(Of Object)
    Return component.Params.Output(index).VolatileData.AllData(False).Select(Function(g) If(g Is Nothing, Nothing, g.ScriptVariable())).ToList()
  End Function

  Public Shared Function Output(Of T)(component As IGH_Component, index As Integer) As List(Of T)
    Return Output(component, index).Cast(Of T)().ToList()
  End Function
End Class
