' Stand-in for Grasshopper (host of Surface Components): the application-wide instances and settings.
Namespace Grasshopper
  Public NotInheritable Class Instances
    Private Sub New()
    End Sub

    Private Shared ReadOnly _server As New Kernel.GH_ComponentServer()

    Public Shared ReadOnly Property ComponentServer As Kernel.GH_ComponentServer
      Get
        Return _server
      End Get
    End Property

    Public Shared ReadOnly Property ActiveRhinoDoc As Rhino.RhinoDoc
      Get
        Return Rhino.RhinoDoc.ActiveDoc
      End Get
    End Property
  End Class

  Public NotInheritable Class CentralSettings
    Private Sub New()
    End Sub

    ''' <summary>Whether the canvas shows full names instead of nicknames.</summary>
    Public Shared Property CanvasFullNames As Boolean
  End Class
End Namespace
