' Computes area, centroid and area moments for one geometry item. It accepts breps, surfaces,
' meshes, circles, rectangles and closed planar curves. Compute turns the incoming goo into a
' brep, mesh or curve, checks it, and asks RhinoCommon's AreaMassProperties for the result. When
' parallel solving is on, SolveInstance works in two passes: the pre-solve pass queues one Compute
' task per item, and the second pass picks up that result or calls Compute directly, then writes
' the seven outputs. A failure adds a runtime error and sets no outputs.
Imports System.Threading.Tasks
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Namespace AnalysisComponents
#Region "Description"
#End Region
  ''' <summary>
  ''' The base class's type argument is what each queued task returns and what GetSolveResults hands
  ''' back, so Compute must produce an AreaMassProperties.
  ''' </summary>
  Public Class Component_AreaMoments_OBSOLETE
    Inherits GH_TaskCapableComponent(Of AreaMassProperties)
#Region "Constructor"
    Public Sub New()
      MyBase.New("Area Moments", "AMoments", "Solve area moments for breps, meshes and planar closed curves.", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddGeometryParameter("Geometry", "G", "Brep, mesh or planar closed curve for area computation", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      ' SolveInstance writes outputs by index, so this registration order decides which value
      ' lands where; inserting a parameter shifts every later index.
      pManager.AddNumberParameter("Area", "A", "Area of geometry", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Area centroid of geometry", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia", "I", "Moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia (error)", "I±", "Errors on Moments of inertia", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary", "S", "Secondary moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary (error)", "S±", "Errors on Secondary moments", GH_ParamAccess.item)
      pManager.AddVectorParameter("Gyration", "G", "Radii of gyration", GH_ParamAccess.item)
    End Sub
    ''' <summary>
    ''' Returns Nothing whenever no area properties can be produced, adding an error where the
    ''' reason is known, and callers then write no outputs; null goo returns Nothing with no
    ''' message.
    ''' </summary>
    Public Function Compute(geometry As IGH_GeometricGoo) As AreaMassProperties
      If geometry Is Nothing Then Return Nothing
#Region "Decode Input"
      Dim brep As Brep = Nothing
      Dim mesh As Mesh = Nothing
      Dim curve As Curve = Nothing
      ' Type tests run from brep to rectangle and stop at the first match, and a wrapper holding a
      ' null value falls through to the next test. Anything unmatched goes to the secondary
      ' conversions, tried in the order curve, brep, mesh.
      Dim isbrep As GH_Brep = TryCast(geometry, GH_Brep)
      If isbrep IsNot Nothing AndAlso isbrep.Value IsNot Nothing Then
        brep = isbrep.Value
      Else
        Dim isbrep2 As GH_Surface = TryCast(geometry, GH_Surface)
        If isbrep2 IsNot Nothing AndAlso isbrep2.Value IsNot Nothing Then
          brep = isbrep2.Value
        Else
          Dim ismesh As GH_Mesh = TryCast(geometry, GH_Mesh)
          If ismesh IsNot Nothing AndAlso ismesh.Value IsNot Nothing Then
            mesh = ismesh.Value
          Else
            Dim iscurve As GH_Curve = TryCast(geometry, GH_Curve)
            If iscurve IsNot Nothing AndAlso iscurve.Value IsNot Nothing Then
              curve = iscurve.Value
            Else
              Dim iscircle As GH_Circle = TryCast(geometry, GH_Circle)
              If iscircle IsNot Nothing Then
                ' Circle and rectangle wrappers are turned into curves, so the closed and planar
                ' checks and the curve solver below handle them like any other curve.
                curve = New ArcCurve(iscircle.Value)
              Else
                Dim isrect As GH_Rectangle = TryCast(geometry, GH_Rectangle)
                If isrect IsNot Nothing Then
                  curve = New PolylineCurve(isrect.Value.ToPolyline)
                Else
                  ' last ditch effort
                  If GH_Convert.ToCurve(geometry, curve, GH_Conversion.Secondary) = True Then
                  ElseIf GH_Convert.ToBrep(geometry, brep, GH_Conversion.Secondary) = True Then
                  ElseIf GH_Convert.ToMesh(geometry, mesh, GH_Conversion.Secondary) Then
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
#End Region
#Region "Solve Instance"
      Dim amp As AreaMassProperties = Nothing
      ' A curve must be closed and also planar within the document tolerance before it is solved;
      ' failing either check ends the method with an error.
      If Not curve Is Nothing Then
        If Not curve.IsClosed Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be closed for Area calculation")
          Return Nothing
        End If
        If Not curve.IsPlanar(tolerance:=GH_Component.DocumentTolerance) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be planar for Area calculation")
          Return Nothing
        End If
        amp = AreaMassProperties.Compute(curve, tolerance:=GH_Component.DocumentTolerance)
      End If
      If Not mesh Is Nothing Then
        ' The four flags request area, first moments, second moments and product moments, so every
        ' value read in SolveInstance is filled in.
        amp = AreaMassProperties.Compute(mesh, True, True, True, True)
      End If
      ' The three solver blocks are separate Ifs, so if more than one input variable held
      ' geometry, the brep result would replace the earlier ones.
      If Not brep Is Nothing Then
        amp = AreaMassProperties.Compute(brep, True, True, True, True)
      End If
      If amp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Area properties could not be solved.")
        Return Nothing
      End If
#End Region
      Return amp
    End Function
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      ' Pre-solve pass: the read is not checked, because a missing item leaves geometry as Nothing
      ' and Compute then returns Nothing. The work is queued with the component's cancellation
      ' token.
      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(0, geometry)
        TaskList.Add(Task(Of AreaMassProperties).Run(Function() Compute(geometry), CancelToken))
      Else
        Dim solveResults As AreaMassProperties = Nothing
        ' GetSolveResults supplies the queued task's result for this iteration. When it returns
        ' False, for example when tasks were not used, the input is read and solved synchronously
        ' here.
        If GetSolveResults(DA, solveResults) Then
        Else
          Dim geometry As IGH_GeometricGoo = Nothing
          If Not DA.GetData(0, geometry) Then Return
          solveResults = Compute(geometry)
        End If
        If Not solveResults Is Nothing Then
          ' Area is reported as an absolute value, so this output is never negative even if the
          ' solver returns a signed area.
          DA.SetData(0, Math.Abs(solveResults.Area))
          DA.SetData(1, solveResults.Centroid)
          DA.SetData(2, solveResults.CentroidCoordinatesMomentsOfInertia)
          DA.SetData(3, solveResults.CentroidCoordinatesMomentsOfInertiaError)
          DA.SetData(4, solveResults.CentroidCoordinatesSecondMoments)
          DA.SetData(5, solveResults.CentroidCoordinatesSecondMomentsError)
          DA.SetData(6, solveResults.CentroidCoordinatesRadiiOfGyration)
        End If
      End If
    End Sub
#End Region
#Region "Component properties"
    ''' <summary>
    ''' Hidden exposure keeps the component off the toolbar, while definitions that already contain
    ''' it still load and run.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    ''' <summary>
    ''' Saved definitions find this component by this GUID; changing it would leave existing files
    ''' unable to resolve it.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{C98C1666-5F29-4bb8-AAFD-BB5A708E8A95}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.AreaMoments_24x24
      End Get
    End Property
#End Region
  End Class
End Namespace
