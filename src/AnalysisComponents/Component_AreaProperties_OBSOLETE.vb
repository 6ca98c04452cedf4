' Computes the area and area centroid of breps, surfaces, meshes, closed planar curves, circles
' and rectangles, as a hidden component that can run on background tasks. With tasks,
' SolveInstance is called twice per solution. The pre-solve pass reads the geometry and queues
' Compute on a task. The second pass collects the finished SolveResults and writes them to the two
' outputs. Compute turns the input into a brep, a mesh or a curve and hands it to
' AreaMassProperties, except for circles and rectangles, which it solves by formula.
Imports System.Drawing
Imports System.Threading.Tasks

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace AnalysisComponents

  Public Class Component_AreaProperties_OBSOLETE
    Inherits GH_TaskCapableComponent(Of Component_AreaProperties_OBSOLETE.SolveResults)

    Public Sub New()
      MyBase.New("Area", "Area", "Solve area properties for breps, meshes and planar closed curves.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGeometryParameter("Geometry", "G", "Brep, mesh or planar closed curve for area computation", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("Area", "A", "Area of geometry", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Area centroid of geometry", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Returns Nothing for missing input or any failure, after adding an error message where the
    ''' cause is known; the caller then leaves both outputs empty. Exact wrapper types are tried
    ''' first, and only when none match are secondary conversions tried, brep first, then curve,
    ''' then mesh.
    ''' </summary>
    Public Function Compute(ByVal geometry As IGH_GeometricGoo) As SolveResults
      If geometry Is Nothing Then Return Nothing

      Dim brp_ As Brep = Nothing
      Dim msh_ As Rhino.Geometry.Mesh = Nothing
      Dim crv_ As Curve = Nothing

      Dim ghBrep_ As GH_Brep = TryCast(geometry, GH_Brep)
      If ghBrep_ IsNot Nothing AndAlso ghBrep_.Value IsNot Nothing Then
        brp_ = ghBrep_.Value
      Else
        Dim ghSurf_ As GH_Surface = TryCast(geometry, GH_Surface)
        If ghSurf_ IsNot Nothing AndAlso ghSurf_.Value IsNot Nothing Then
          brp_ = ghSurf_.Value
        Else
          Dim ghMsh_ As GH_Mesh = TryCast(geometry, GH_Mesh)
          If ghMsh_ IsNot Nothing AndAlso ghMsh_.Value IsNot Nothing Then
            msh_ = ghMsh_.Value
          Else
            Dim ghCrv_ As GH_Curve = TryCast(geometry, GH_Curve)
            If ghCrv_ IsNot Nothing AndAlso ghCrv_.Value IsNot Nothing Then
              crv_ = ghCrv_.Value
            Else
              Dim ghCir_ As GH_Circle = TryCast(geometry, GH_Circle)
              If ghCir_ IsNot Nothing Then
                Dim cir_ As Circle = ghCir_.Value
                ' Circles skip mass properties: a radius of 2 gives 4π, about 12.566, with the
                ' circle centre as centroid.
                Return New SolveResults(Math.PI * cir_.Radius * cir_.Radius, cir_.Center)

              Else
                Dim ghRec_ As GH_Rectangle = TryCast(geometry, GH_Rectangle)
                If ghRec_ IsNot Nothing Then
                  Dim rec_ As Rectangle3d = ghRec_.Value
                  ' Width or height may come out negative, so the product is made positive: a
                  ' width of -3 and a height of 2 give an area of 6.
                  Return New SolveResults(Math.Abs(rec_.Width * rec_.Height), rec_.Center)

                ElseIf Not GH_Convert.ToBrep(geometry, brp_, GH_Conversion.Secondary) Then
                  If Not GH_Convert.ToCurve(geometry, crv_, GH_Conversion.Secondary) Then
                    GH_Convert.ToMesh(geometry, msh_, GH_Conversion.Secondary)
                  End If
                End If

              End If 'Circle

            End If 'Curve
          End If  'Mesh
        End If 'Surface
      End If 'Brep

      Dim amp_ As AreaMassProperties = Nothing
      If crv_ IsNot Nothing Then
        ' Open or non-planar curves enclose no area, so they stop here with an error instead of
        ' reaching AreaMassProperties.
        If Not crv_.IsClosed Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be closed for Area calculation") : Return Nothing
        ElseIf Not crv_.IsPlanar(DocumentTolerance) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be planar for Area calculation") : Return Nothing
        End If
        amp_ = AreaMassProperties.Compute(crv_, DocumentTolerance)
      End If
      ' The flags request area and first moments only, which is all the centroid needs; second and
      ' product moments are skipped. If more than one of curve, mesh or brep were set, the brep
      ' result is kept because it is computed last.
      If msh_ IsNot Nothing Then amp_ = AreaMassProperties.Compute(msh_, True, True, False, False)
      If brp_ IsNot Nothing Then amp_ = AreaMassProperties.Compute(brp_, True, True, False, False)

      If amp_ Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Area properties could not be solved.") : Return Nothing
      Else
        Return New SolveResults(Math.Abs(amp_.Area), amp_.Centroid)
      End If
    End Function

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(0, geometry)

        ' The geometry is captured for each iteration so each task computes its own item, and
        ' CancelToken lets the solver drop queued work.
        TaskList.Add(Task.Run(Function() Compute(geometry), CancelToken))
      Else
        Dim result As SolveResults = Nothing
        ' GetSolveResults yields the queued result when tasks ran; otherwise the input is read and
        ' computed in place, so the component also works without the pre-solve pass.
        If Not GetSolveResults(DA, result) Then
          Dim geom As IGH_GeometricGoo = Nothing
          If Not DA.GetData(0, geom) Then Return
          result = Compute(geom)

        End If

        If result IsNot Nothing Then
          DA.SetData(0, result.Area)
          DA.SetData(1, result.Centroid)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Hidden keeps the component off the toolbar, while files that already contain it still
        ' load by its GUID.
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{2E205F24-9279-47b2-B414-D06DCD0B21A7}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.AreaProperties_24x24
      End Get
    End Property

    ''' <summary>
    ''' Read-only pair carried from a worker task back to the solve pass that writes the outputs.
    ''' </summary>
    Public Class SolveResults
      Public ReadOnly Property Area As Double
      Public ReadOnly Property Centroid As Point3d

      Public Sub New(ByVal area As Double, ByVal centroid As Point3d)
        _Area = area
        _Centroid = centroid
      End Sub
    End Class

  End Class

End Namespace
