' Stand-in for RhinoCommon (host of Surface Components): Interval, a pair of numbers T0, T1.
Namespace Rhino.Geometry
  Public Structure Interval
    Public Property T0 As Double
    Public Property T1 As Double

    Public Sub New(t0 As Double, t1 As Double)
      Me.T0 = t0 : Me.T1 = t1
    End Sub

    Public Shared ReadOnly Property Unset As Interval
      Get
        Return New Interval(RhinoMath.UnsetValue, RhinoMath.UnsetValue)
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(T0) AndAlso RhinoMath.IsValidDouble(T1)
      End Get
    End Property

    Public ReadOnly Property Min As Double
      Get
        Return Math.Min(T0, T1)
      End Get
    End Property

    Public ReadOnly Property Max As Double
      Get
        Return Math.Max(T0, T1)
      End Get
    End Property

    Public ReadOnly Property Mid As Double
      Get
        Return 0.5 * (T0 + T1)
      End Get
    End Property

    ''' <summary>T1 - T0, negative for a decreasing interval.</summary>
    Public ReadOnly Property Length As Double
      Get
        Return T1 - T0
      End Get
    End Property

    Public ReadOnly Property IsSingleton As Boolean
      Get
        Return IsValid AndAlso T0 = T1
      End Get
    End Property

    Public Sub Swap()
      Dim t As Double = T0
      T0 = T1 : T1 = t
    End Sub

    ''' <summary>The value at normalised parameter t: 0 gives T0, 1 gives T1.</summary>
    Public Function ParameterAt(normalizedParameter As Double) As Double
      Return (1.0 - normalizedParameter) * T0 + normalizedParameter * T1
    End Function

    ''' <summary>Inverse of ParameterAt: T0 gives 0, T1 gives 1.</summary>
    Public Function NormalizedParameterAt(intervalParameter As Double) As Double
      Return (intervalParameter - T0) / (T1 - T0)
    End Function
  End Structure
End Namespace
