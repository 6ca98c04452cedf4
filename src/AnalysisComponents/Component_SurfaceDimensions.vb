' Reports the approximate U and V lengths of one surface per iteration through RhinoCommon's
' BrepFace.GetSurfaceSize.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents
  Public Class Component_SurfaceDimensions
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Dimensions", "Dim", "Get the approximate dimensions of a surface", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Surface to measure", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("U dimension", "U", "Approximate dimension in U direction", GH_ParamAccess.item)
      pManager.AddNumberParameter("V dimension", "V", "Approximate dimension in V direction", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' The surface input is read as a brep and only its first face is measured, so the two numbers
    ''' follow that face's own U and V directions.
    ''' </summary>
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim srf As Brep = Nothing
      If Not DA.GetData(0, srf) Then Return

      Dim uSize, vSize As Double
      ' When measuring fails, the error is raised and neither output is set, so downstream
      ' components receive no numbers rather than zeros.
      If Not srf.Faces(0).GetSurfaceSize(uSize, vSize) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface size could not be measured")
      Else
        DA.SetData(0, uSize)
        DA.SetData(1, vSize)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New Guid("{F241E42E-8983-4ed3-B869-621C07630B00}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.SurfaceDimensions_24x24
      End Get
    End Property
  End Class
End Namespace
