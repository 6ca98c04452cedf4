' Cuts a rectangular parameter-space piece out of a surface. The requested UV domain is clamped
' into the face's own domain, and the Limit helper does the clamping in place, one value at a
' time. If either direction collapses below 1e-8 the request is rejected with a warning; otherwise
' it is passed to BrepFace.Trim.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_IsoTrim
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Isotrim", "SubSrf", "Extract an isoparametric subset of a surface.", "Surface", "Util")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddInterval2DParameter("Domain", "D", "Domain of subset", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Subset of base surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ghSrf As GH_Surface = Nothing
      Dim dom As New UVInterval(Interval.Unset, Interval.Unset)
      If (Not DA.GetData(0, ghSrf)) Then Return
      If (Not DA.GetData(1, dom)) Then Return
      ' An invalid domain, including the default pair of unset intervals, ends the solution with
      ' no output and no message.
      If (Not dom.IsValid) Then Return

      'Get surface to be trimmed
      Dim face As BrepFace = ghSrf.Face

      'Get base surface domain
      Dim dU0 As Double = face.Domain(0).Min
      Dim dU1 As Double = face.Domain(0).Max
      Dim dV0 As Double = face.Domain(1).Min
      Dim dV1 As Double = face.Domain(1).Max

      'Trim base surface
      Dim U0 As Double = dom.U.Min
      Dim U1 As Double = dom.U.Max
      Dim V0 As Double = dom.V.Min
      Dim V1 As Double = dom.V.Max
      ' Each bound is clamped separately, so a domain partly outside the face shrinks to the
      ' overlap; with a face U domain of 0 to 10, a request of -2 to 4 becomes 0 to 4.
      Limit(U0, dU0, dU1)
      Limit(U1, dU0, dU1)
      Limit(V0, dV0, dV1)
      Limit(V1, dV0, dV1)

      'Validate subset
      Dim dU As Double = 0.00000001
      ' A request lying wholly outside the face clamps both bounds to the same edge, for example
      ' 12 to 15 on a 0 to 10 domain becomes 10 to 10, and it is caught here as singular.
      If (U1 - U0 < dU) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Subsurface is invalid because the trimming U-domain is singular.")
        Return
      End If
      If (V1 - V0 < dU) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Subsurface is invalid because the trimming V-domain is singular.")
        Return
      End If
      If (U0 > dU1 + dU) OrElse (U1 < dU0 - dU) OrElse (V0 > dV1 + dU) OrElse (V1 < dV0 - dU) Then Return

      Dim subFace As Surface = ghSrf.Face.Trim(New Interval(U0, U1), New Interval(V0, V1))
      DA.SetData(0, subFace)
    End Sub

    ''' <summary>
    ''' Clamps v into the range from min to max by reference; because Min is applied before Max, min
    ''' wins when the bounds are reversed.
    ''' </summary>
    Protected Sub Limit(ByRef v As Double, ByVal min As Double, ByVal max As Double)
      v = Math.Min(v, max)
      v = Math.Max(v, min)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{6A9CCAAB-1B03-484e-BBDA-BE9C81584A66}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.SubSurface_24x24
      End Get
    End Property

  End Class

End Namespace
