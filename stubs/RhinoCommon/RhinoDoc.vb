' Stand-in for RhinoCommon (host of Surface Components): the document, whose tolerances and units are the stand-in's settings.
Namespace Rhino
  Public Class RhinoDoc
    Private Shared ReadOnly _active As New RhinoDoc()

    Public Shared ReadOnly Property ActiveDoc As RhinoDoc
      Get
        Return _active
      End Get
    End Property

    Public Property ModelAbsoluteTolerance As Double = 0.01
    Public Property ModelAngleToleranceRadians As Double = Math.PI / 180.0
    ''' <summary>The stand-in document's units are millimetres.</summary>
    Public Property ModelUnitSymbol As String = "mm"
    Public ReadOnly Property Views As New Rhino.DocObjects.Tables.ViewTable()
  End Class
End Namespace
