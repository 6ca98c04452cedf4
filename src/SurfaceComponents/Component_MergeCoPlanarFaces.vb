' Merges adjacent coplanar faces of a single Brep at the document tolerance and reports the face
' count before and after, so the difference shows how many faces were removed.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_MergeCoPlanarFaces
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Merge Faces", "FMerge", "Merge all adjacent co-planar faces in a brep", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Brep to simplify", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Breps", "B", "Simplified Brep", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Before", "N0", "Number of faces before simplification", GH_ParamAccess.item)
      pManager.AddIntegerParameter("After", "N1", "Number of faces after simplification", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim inputBrep As Brep = Nothing
      If (Not DA.GetData(0, inputBrep)) Then Return

      ' If the input Brep is null, all three outputs are left empty.
      If (Not inputBrep Is Nothing) Then
        Dim nFaces0 As Integer = inputBrep.Faces.Count
        ' The Before count is taken from the input before copying, and the merge runs on a
        ' duplicate so the incoming Brep stays unchanged for any other consumer of the same data.
        inputBrep = inputBrep.DuplicateBrep()
        ' The copy is modified in place, so both counts come from the same object; 12 before
        ' and 6 after means six faces were merged away.
        inputBrep.MergeCoplanarFaces(Me.DocumentTolerance())
        ' When no faces are coplanar neighbours, Before and After come out equal.
        Dim nFaces1 As Integer = inputBrep.Faces.Count
        DA.SetData(0, inputBrep)
        DA.SetData(1, nFaces0)
        DA.SetData(2, nFaces1)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D6B43673-55DD-4e2f-95C4-6C69A14513A6}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MergeCoplanarFaces_24x24
      End Get
    End Property

  End Class

End Namespace
