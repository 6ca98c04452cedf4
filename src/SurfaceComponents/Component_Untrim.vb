' Removes the trim curves from a surface, working on a duplicate so the incoming data is left
' unmodified. An input that is already an untrimmed surface is passed through as is, and a failed
' untrim reports an error with no output.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_Untrim
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Untrim", "Untrim", "Remove all trim curves from a surface.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Untrimmed surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim gh_srf As GH_Surface = Nothing
      If (Not iData.GetData(0, gh_srf)) Then Return

      ' Value.IsSurface marks an untrimmed single-face Brep, for which untrimming would change
      ' nothing.
      If (Not gh_srf.Value.IsSurface) Then
        ' Untrim acts on the object it is called on, so it is called on the duplicate rather than
        ' the input.
        Dim srf As GH_Surface = gh_srf.DuplicateSurface()
        If (Not (srf.Untrim())) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Untrimming failed")
          Return
        End If
        iData.SetData(0, srf)
      Else
        iData.SetData(0, gh_srf)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{FA92858A-A180-4545-AD4D-0DC644B3A2A8}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.UnTrim_24x24
      End Get
    End Property

  End Class

End Namespace
