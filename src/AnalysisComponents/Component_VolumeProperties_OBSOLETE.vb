' Computes volume and volume centroid for one brep, surface, mesh or box. The pair travels in the
' nested SolveResults type so it can pass through the task-capable base class. Compute decodes the
' goo and answers boxes directly from their dimensions. Everything else goes to
' VolumeMassProperties, with a warning for open shapes. SolveInstance follows the two-pass
' pattern: queue Compute tasks during pre-solve, then fetch or compute the result and write volume
' and centroid.
Imports System.Threading.Tasks
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Namespace AnalysisComponents
#Region "Description"
#End Region
  ''' <summary>
  ''' The base class is parameterised with the nested SolveResults, so task results carry only
  ''' volume and centroid rather than a whole mass-properties object.
  ''' </summary>
  Public Class Component_VolumeProperties_OBSOLETE
    Inherits GH_TaskCapableComponent(Of Component_VolumeProperties_OBSOLETE.SolveResults)
#Region "Constructor"
    Public Sub New()
      MyBase.New("Volume", "Volume", "Solve volume properties for closed breps and meshes.", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddGeometryParameter("Geometry", "G", "Closed brep or mesh for volume computation", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("Volume", "V", "Volume of geometry", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Volume centroid of geometry", GH_ParamAccess.item)
    End Sub
    ''' <summary>
    ''' Returns Nothing when no volume can be found, adding an error when the solver fails; null goo
    ''' returns Nothing with no message.
    ''' </summary>
    Public Function Compute(ByVal geometry As IGH_GeometricGoo) As SolveResults
      If geometry Is Nothing Then Return Nothing
      ' decode input data
      Dim brep As Brep = Nothing
      Dim mesh As Mesh = Nothing
      Dim isbrep As GH_Brep = TryCast(geometry, GH_Brep)
      If Not isbrep Is Nothing AndAlso Not isbrep.Value Is Nothing Then
        brep = isbrep.Value
      Else
        Dim isbrep2 As GH_Surface = TryCast(geometry, GH_Surface)
        If Not isbrep2 Is Nothing AndAlso Not isbrep2.Value Is Nothing Then
          brep = isbrep2.Value
        Else
          Dim ismesh As GH_Mesh = TryCast(geometry, GH_Mesh)
          If Not ismesh Is Nothing AndAlso Not ismesh.Value Is Nothing Then
            mesh = ismesh.Value
          Else
            ' Boxes are tested before the secondary conversions, so they are solved directly and
            ' never reach the mass-properties solver or the open-shape warnings.
            Dim isbox As GH_Box = TryCast(geometry, GH_Box)
            If Not isbox Is Nothing Then
              Dim bx As Box = isbox.Value
              ' Volume is the product of the three interval lengths, made positive. Lengths 2, 3
              ' and 4 give 24; a reversed interval of length -2 gives -24, which Abs turns into
              ' 24. The box center serves as the centroid.
              Dim volume As Double = Math.Abs(bx.X.Length * bx.Y.Length * bx.Z.Length)
              Return New SolveResults(volume, bx.Center)
            Else
              ' last ditch effort
              If GH_Convert.ToBrep(geometry, brep, GH_Conversion.Secondary) Then
              ElseIf GH_Convert.ToMesh(geometry, mesh, GH_Conversion.Secondary) Then
              End If
            End If
          End If
        End If
      End If
      ' now compute
      Dim vp As VolumeMassProperties = Nothing
      ' Mesh and brep are handled in separate Ifs, so a brep result would replace a mesh result if
      ' both were set.
      If Not mesh Is Nothing Then
        If Not mesh.IsClosed Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for an open mesh.")
        End If
        vp = VolumeMassProperties.Compute(mesh)
      End If
      If Not brep Is Nothing Then
        ' Open shapes only add a warning; their volume is still computed and returned.
        If Not brep.IsSolid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for an open brep.")
        End If
        vp = VolumeMassProperties.Compute(brep)
      End If
      If vp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Volume properties could not be solved.")
        Return Nothing
      Else
        ' Only volume and centroid are kept from the solver result.
        Return New SolveResults(vp.Volume, vp.Centroid)
      End If
    End Function
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(0, geometry)
        TaskList.Add(Task(Of SolveResults).Run(Function() Compute(geometry), CancelToken))
      Else
        Dim solveResults As SolveResults = Nothing
        ' With no task result for this iteration, the input is read and solved synchronously; a
        ' missing item ends the iteration without outputs.
        If GetSolveResults(DA, solveResults) Then
        Else
          Dim geometry As IGH_GeometricGoo = Nothing
          If Not DA.GetData(0, geometry) Then Return
          solveResults = Compute(geometry)
        End If
        If Not solveResults Is Nothing Then
          DA.SetData(0, solveResults.Volume)
          DA.SetData(1, solveResults.Centroid)
        End If
      End If
    End Sub
#End Region
#Region "Component properties"
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{224F7648-5956-4b26-80D9-8D771F3DFD5D}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VolumeProperties_24x24
      End Get
    End Property
#End Region
#Region "Solve result storage"
    ''' <summary>
    ''' Immutable pair handed from the task back to SolveInstance; the constructor assigns the
    ''' read-only properties through their backing fields.
    ''' </summary>
    Public Class SolveResults
      Public ReadOnly Property Volume As Double
      Public ReadOnly Property Centroid As Point3d
      Public Sub New(volume As Double, centroid As Point3d)
        _Volume = volume
        _Centroid = centroid
      End Sub
    End Class
#End Region
  End Class
End Namespace
