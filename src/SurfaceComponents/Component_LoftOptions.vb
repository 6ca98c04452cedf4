' Builds a RhinoCommon LoftOptions value from five item inputs and outputs it through a
' Param_LoftOptions parameter. SolveInstance reads each input in order, chooses one fit mode from
' the rebuild count and refit tolerance, and maps the integer type to a LoftType.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_LoftOptions
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Loft Options", "Loft Opt", "Create loft options from atomic inputs", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      ' Every input has a default, so the component runs with no wires connected.
      pManager.AddBooleanParameter("Closed", "Cls", "Closed loft", GH_ParamAccess.item, False)
      pManager.AddBooleanParameter("Adjust", "Adj", "Adjust seams", GH_ParamAccess.item, False)
      pManager.AddIntegerParameter("Rebuild", "Rbd", "Rebuild count (zero = no rebuild)", GH_ParamAccess.item, 0)
      pManager.AddNumberParameter("Refit", "Rft", "Refit tolerance (zero = no refit)", GH_ParamAccess.item, 0.0)
      pManager.AddIntegerParameter("Type", "T", "Loft type (0=Normal, 1=Loose, 2=Tight, 3=Straight, 5=Uniform)", GH_ParamAccess.item, 0)

      ' pManager(4) is the Type input just added; its named values are the LoftType members as
      ' integers, so they must stay matched to the Select Case numbers below.
      Dim typeParam As Grasshopper.Kernel.Parameters.Param_Integer = TryCast(pManager(4), Grasshopper.Kernel.Parameters.Param_Integer)
      If typeParam IsNot Nothing Then
        typeParam.AddNamedValue("Normal", LoftType.Normal)
        typeParam.AddNamedValue("Loose", LoftType.Loose)
        typeParam.AddNamedValue("Tight", LoftType.Tight)
        typeParam.AddNamedValue("Straight", LoftType.Straight)
        typeParam.AddNamedValue("Uniform", LoftType.Uniform)
      End If
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      Dim param As Param_LoftOptions = New Param_LoftOptions()
      pManager.AddParameter(param, "Options", "O", "Loft options", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim closed As Boolean = False
      Dim adjust As Boolean = False
      Dim rebuildCount As Integer = 0
      Dim refitTolerance As Double = 0.0
      Dim itype As Integer = 0

      ' Each GetData is nested inside the previous one, so if any input can't be read, nothing is
      ' output.
      If DA.GetData(0, closed) Then
        If DA.GetData(1, adjust) Then
          If DA.GetData(2, rebuildCount) Then
            If DA.GetData(3, refitTolerance) Then
              If DA.GetData(4, itype) Then

                Dim val As New LoftOptions

                val.AdjustSeams = adjust
                val.ClosedLoft = closed
                ' Rebuild takes precedence over refit: a count of 10 with a tolerance of 0.01
                ' gives Rebuild with a count of 10 and ignores the tolerance. Zero or negative
                ' values for both give no simplification.
                If (rebuildCount > 0) Then
                  val.LoftFit = LoftSimplify.Rebuild
                  val.RebuildCount = rebuildCount
                ElseIf (refitTolerance > 0.0) Then
                  val.LoftFit = LoftSimplify.Refit
                  val.RefitTolerance = refitTolerance
                Else
                  val.LoftFit = LoftSimplify.None
                End If

                Select Case itype
                  Case 0
                    val.LoftType = LoftType.Normal
                  Case 1
                    val.LoftType = LoftType.Loose
                  Case 2
                    val.LoftType = LoftType.Tight
                  Case 3
                    val.LoftType = LoftType.Straight
                  ' Value 4 is accepted here and maps to Developable.
                  Case 4
                    val.LoftType = LoftType.Developable
                  Case 5
                    val.LoftType = LoftType.Uniform
                  ' Any other number raises an error, yet the options are still output, with
                  ' LoftType not set by this code.
                  Case Else
                    Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unknown Loft type provided")
                End Select

                DA.SetData(0, val)
              End If
            End If
          End If
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.LoftSettings_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{45F19D16-1C9F-4b0f-A9A6-45A77F3D206C}")
      End Get
    End Property
  End Class
End Namespace
