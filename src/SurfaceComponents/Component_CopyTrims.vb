' Applies the trim curves of the source's first face to the target's first face through
' Brep.CopyTrimCurves at the document tolerance. The output is the retrimmed Brep, or an error
' when the call returns nothing.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_CopyTrims
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Copy Trim", "Trim", "Copy UV trim data from one surface to another.", "Surface", "Util")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddSurfaceParameter("Source", "S", "Source surface", GH_ParamAccess.item)
      pManager.AddSurfaceParameter("Target", "T", "Target surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Retrimmed surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim brep_in As Brep = Nothing
      Dim brep_surf As Brep = Nothing
      If (Not DA.GetData(0, brep_in)) Then Return
      If (Not DA.GetData(1, brep_surf)) Then Return

      ' Only face 0 of each input is used, so for a polysurface input all other faces are ignored.
      Dim copied As Brep = Brep.CopyTrimCurves(brep_in.Faces(0), brep_surf.Faces(0), Me.DocumentTolerance)
      ' On failure nothing is written to the output, so downstream components receive no data for
      ' this solution.
      If (copied Is Nothing) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Trim data could not be copied")
      Else
        DA.SetData(0, copied)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{5D192B90-1AE3-4439-BBDE-B05976FC4AC3}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.ReTrim_24x24
      End Get
    End Property

  End Class

End Namespace
