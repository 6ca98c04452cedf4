' Stand-in for RhinoCommon (host of Surface Components): UVInterval, a pair of domains for surface parameters.
Namespace Rhino.Geometry
  Public Structure UVInterval
    Public Property U As Interval
    Public Property V As Interval

    Public Sub New(u As Interval, v As Interval)
      Me.U = u : Me.V = v
    End Sub

    Public ReadOnly Property IsValid As Boolean
      Get
        Return U.IsValid AndAlso V.IsValid
      End Get
    End Property
  End Structure
End Namespace
