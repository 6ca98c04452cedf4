' Rebuilds the trimming of a target surface from the 3D trim data of a source Brep, using
' Brep.CreateTrimmedSurface at the document tolerance. If the source is a plain surface there is
' nothing to transfer, so the target's first face is returned as a surface copy. If retrimming
' fails, the same copy is output along with an error.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Namespace SurfaceComponents

  Public Class Component_ReTrim
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Retrim", "Retrim", "Retrim a surface based on 3D trim data from another surface.", "Surface", "Util")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddSurfaceParameter("Source", "S", "Source surface providing the UV trim data.", GH_ParamAccess.item)
      pManager.AddSurfaceParameter("Target", "T", "Target surface to be trimmed", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Retrimmed surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim brep_in As Brep = Nothing
      Dim brep_surf As Brep = Nothing

      If (Not iData.GetData(0, brep_in)) Then Return
      If (Not iData.GetData(1, brep_surf)) Then Return

      ' IsSurface marks the source as a plain surface with no trim data to apply.
      If brep_in.IsSurface Then
        iData.SetData(0, brep_surf.Faces(0).DuplicateSurface())
      Else
        ' Only the first face of each input takes part in the retrim.
        Dim retrimmed As Brep = Brep.CreateTrimmedSurface(brep_in.Faces(0), brep_surf.Faces(0), Me.DocumentTolerance)
        If (retrimmed Is Nothing) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Retrim operation failed")
          ' Unlike an empty output, this fallback still gives downstream components a surface to
          ' work with when the retrim fails.
          iData.SetData(0, brep_surf.Faces(0).DuplicateSurface())
        Else
          iData.SetData(0, retrimmed)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{A1DA39B7-6387-4522-BF2B-2EAEE6B14072}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CopyTrims_24x24
      End Get
    End Property

  End Class

End Namespace
