' Stand-in for RhinoCommon (host of Surface Components): Rhino.RhinoMath constants and helpers.
Namespace Rhino
  Public NotInheritable Class RhinoMath
    Private Sub New()
    End Sub

    Public Const UnsetValue As Double = -1.23432101234321E+308
    Public Const ZeroTolerance As Double = 2.3283064365386963E-10
    Public Const SqrtEpsilon As Double = 1.490116119385E-08

    Public Shared Function ToRadians(degrees As Double) As Double
      Return degrees * Math.PI / 180.0
    End Function

    Public Shared Function Clamp(value As Double, bound1 As Double, bound2 As Double) As Double
      Dim lo As Double = Math.Min(bound1, bound2), hi As Double = Math.Max(bound1, bound2)
      If value < lo Then Return lo
      If value > hi Then Return hi
      Return value
    End Function

    ''' <summary>True when x is neither NaN, infinite nor UnsetValue.</summary>
    Public Shared Function IsValidDouble(x As Double) As Boolean
      Return x <> UnsetValue AndAlso Not Double.IsNaN(x) AndAlso Not Double.IsInfinity(x)
    End Function
  End Class
End Namespace
