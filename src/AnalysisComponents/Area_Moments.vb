' Computes area mass properties (area, centroid, moments of inertia, secondary moments and radii
' of gyration, most with error estimates) for geometry arriving on a Grasshopper input, and
' supplies an upgrader that swaps an older component for a newer one. A shared parameter server
' lists the outputs as value/error pairs, and only the value outputs are registered when the
' component is created. BeforeSolveInstance looks up where each output currently sits, and the
' Compute flags derived from those positions decide how much work AreaMassProperties does.
' SolveInstance either queues Compute on a background task during the pre-solve pass, or takes the
' finished result (or computes on the spot) and writes only to outputs that exist. Compute reduces
' every accepted input to a brep, a mesh or a closed planar curve before solving.
Imports System.Collections.Generic
Imports System.Linq

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Imports SurfaceComponents.Types

Namespace AnalysisComponents

  Public Class Component_AreaMoments
    Inherits MassPropertiesComponent(Of AreaMassProperties)

    ''' <summary>
    ''' Outputs alternate value then error, so index i and i+1 form a pair; RegisterOutputParams and
    ''' BeforeSolveInstance both depend on this order. Gyration at index 8 has no error twin.
    ''' </summary>
    Friend Shared ReadOnly _VariableParams As GH_ComponentVariableParamServer = New GH_ComponentVariableParamServer(New IGH_Param() _
    {
      New Param_Geometry() With {.Name = "Geometry", .NickName = "G", .Description = "Brep, mesh or planar closed curve for area computation"}
    },
    New IGH_Param() _
    {
      New Param_Number() With {.Name = "Area", .NickName = "A", .Description = "Area of geometry", .Optional = True},
      New Param_Number() With {.Name = "Area (error)", .NickName = "A±", .Description = "Error on Volume of geometry", .Optional = True},
      New Param_Point() With {.Name = "Centroid", .NickName = "C", .Description = "Volume centroid of geometry", .Optional = True},
      New Param_Vector() With {.Name = "Centroid (error)", .NickName = "C±", .Description = "Errors on centroid of geometry", .Optional = True},
      New Param_Vector() With {.Name = "Inertia", .NickName = "I", .Description = "Moments of inertia around the centroid", .Optional = True},
      New Param_Vector() With {.Name = "Inertia (error)", .NickName = "I±", .Description = "Errors on Moments of inertia", .Optional = True},
      New Param_Vector() With {.Name = "Secondary", .NickName = "S", .Description = "Secondary moments of inertia around the centroid", .Optional = True},
      New Param_Vector() With {.Name = "Secondary (error)", .NickName = "S±", .Description = "Errors on Secondary moments", .Optional = True},
      New Param_Vector() With {.Name = "Gyration", .NickName = "G", .Description = "Radii of gyration", .Optional = True}
    })

    ''' <summary>
    ''' Lets derived components reuse this logic under their own name, nickname, description and
    ''' tab.
    ''' </summary>
    Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
      MyBase.New(name, nickname, description, category, subCategory)
    End Sub

    Public Sub New()
      MyBase.New("Area Moments", "AMoments", "Solve area moments for breps, meshes and planar closed curves.", "Surface", "Analysis")
    End Sub

    ''' <summary>
    ''' Returns the single shared server, so every instance of this component reads the same
    ''' parameter templates.
    ''' </summary>
    Friend Overrides ReadOnly Property VariableParams As GH_ComponentVariableParamServer
      Get
        Return _VariableParams
      End Get
    End Property

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)

      ' Registers only even indices 0, 2, 4, 6 and 8 (Area, Centroid, Inertia, Secondary,
      ' Gyration), each passed through CreateTwinParam rather than adding the shared template
      ' object itself.
      For i As Int32 = 0 To VariableParams.Output.Length - 1

        'Only create primary parameters
        If i Mod 2 <> 0 Then Continue For

        pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(i)))

      Next i
    End Sub

    ''' <summary>
    ''' Each index holds the current position of its parameter, or -1 when that parameter is not on
    ''' the component; all are refreshed before every solve.
    ''' </summary>
    Public Property GeometryIndex As Int32 = -1

    Public Property AreaIndex As Int32 = -1

    Public Property AreaErrorIndex As Int32 = -1

    Public Property CentroidIndex As Int32 = -1

    Public Property CentroidErrorIndex As Int32 = -1

    Public Property InertiaIndex As Int32 = -1

    Public Property InertiaErrorIndex As Int32 = -1

    Public Property SecondaryIndex As Int32 = -1

    Public Property SecondaryErrorIndex As Int32 = -1

    Public Property GyrationIndex As Int32 = -1

    Protected Overrides Sub BeforeSolveInstance()
      ' Lookups go by name, so outputs the user has removed or that sit at other positions are
      ' still resolved correctly; these run before the base call so the indices are ready for the
      ' solve that follows.
      GeometryIndex = Me.Params.IndexOfInputParam(VariableParams.Input(0).Name)
      AreaIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(0).Name)
      AreaErrorIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(1).Name)
      CentroidIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(2).Name)
      CentroidErrorIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(3).Name)
      InertiaIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(4).Name)
      InertiaErrorIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(5).Name)
      SecondaryIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(6).Name)
      SecondaryErrorIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(7).Name)
      GyrationIndex = Me.Params.IndexOfOutputParam(VariableParams.Output(8).Name)
      MyBase.BeforeSolveInstance()
    End Sub

    ''' <summary>
    ''' Area and its error need the zeroth moment only, independent of the other flags.
    ''' </summary>
    Public ReadOnly Property ComputeArea() As Boolean
      Get
        Return AreaIndex >= 0 OrElse AreaErrorIndex >= 0
      End Get
    End Property

    ''' <summary>
    ''' The flags chain downward: only a Gyration output present makes ComputeProductMoments true,
    ''' which makes ComputeSecondMoments and then ComputeFirstMoments true, while ComputeArea stays
    ''' false unless an Area output exists.
    ''' </summary>
    Public ReadOnly Property ComputeFirstMoments() As Boolean
      Get
        Return ComputeSecondMoments OrElse
          CentroidIndex >= 0 OrElse CentroidErrorIndex >= 0
      End Get
    End Property

    Public ReadOnly Property ComputeSecondMoments As Boolean
      Get
        Return ComputeProductMoments OrElse
          InertiaIndex >= 0 OrElse InertiaErrorIndex >= 0 OrElse
          SecondaryIndex >= 0 OrElse SecondaryErrorIndex >= 0
      End Get
    End Property

    Public ReadOnly Property ComputeProductMoments As Boolean
      Get
        Return GyrationIndex >= 0
      End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for null input, unusable curves or failed solves, adding a runtime error
    ''' message for each failure after null.
    ''' </summary>
    Public Function Compute(geometry As IGH_GeometricGoo) As AreaMassProperties
      If geometry Is Nothing Then Return Nothing

      Dim brepData As Brep = Nothing
      Dim meshData As Mesh = Nothing
      Dim crvData As Curve = Nothing

      'check the basic types
      Dim ghBrep As GH_Brep = TryCast(geometry, GH_Brep)
      ' Types are tried in a fixed order and the first match wins; surfaces and extrusions become
      ' breps, circles and rectangles become curves, and a box is meshed.
      If ghBrep IsNot Nothing AndAlso ghBrep.Value IsNot Nothing Then

        'get the object
        brepData = ghBrep.Value
      Else

        Dim ghSurface As GH_Surface = TryCast(geometry, GH_Surface)

        If ghSurface IsNot Nothing AndAlso ghSurface.Value IsNot Nothing Then

          'get the object
          brepData = ghSurface.Value
        Else

          Dim ghExtrusion As GH_Extrusion = TryCast(geometry, GH_Extrusion)

          If ghExtrusion IsNot Nothing AndAlso ghExtrusion.Value IsNot Nothing Then

            'get the object and convert
            brepData = ghExtrusion.Value.ToBrep()
          Else

            Dim ghMesh As GH_Mesh = TryCast(geometry, GH_Mesh)

            If ghMesh IsNot Nothing AndAlso ghMesh.Value IsNot Nothing Then

              'get the object
              meshData = ghMesh.Value
            Else

              Dim ghCurve As GH_Curve = TryCast(geometry, GH_Curve)

              If ghCurve IsNot Nothing AndAlso ghCurve.Value IsNot Nothing Then

                'get the object
                crvData = ghCurve.Value
              Else

                'check more specific types
                Dim ghCircle As GH_Circle = TryCast(geometry, GH_Circle)

                If ghCircle IsNot Nothing Then

                  'get the object and convert
                  crvData = New ArcCurve(ghCircle.Value)
                Else

                  Dim ghRectangle As GH_Rectangle = TryCast(geometry, GH_Rectangle)

                  If ghRectangle IsNot Nothing Then

                    'get the object and convert
                    crvData = New PolylineCurve(ghRectangle.Value.ToPolyline)
                  Else

                    Dim ghBox As GH_Box = TryCast(geometry, GH_Box)

                    ' Box values are structures, so validity is tested instead of Nothing.
                    If ghBox IsNot Nothing AndAlso ghBox.Value.IsValid Then

                      'get the object 
                      meshData = ghBox.Mesh()
                    Else
                      ' Last resort: secondary conversions are tried as curve, then brep, then
                      ' mesh, and AndAlso stops at the first that succeeds.
                      If Not GH_Convert.ToCurve(geometry, crvData, GH_Conversion.Secondary) AndAlso
                         Not GH_Convert.ToBrep(geometry, brepData, GH_Conversion.Secondary) Then
                        GH_Convert.ToMesh(geometry, meshData, GH_Conversion.Secondary)
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If

      Dim resultMassProp As AreaMassProperties = Nothing

      'calculate properties
      If crvData IsNot Nothing Then

        'check the curve is planar closed and use tolerance here to fix imperfect curves from JoinCurves etc
        If Not crvData.IsClosed Then

          ' An open curve encloses no region, so there is nothing to measure.
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be closed for Area calculation")
          Return Nothing
        ElseIf Not crvData.IsPlanar(DocumentTolerance) Then

          ' Planarity uses the document tolerance so curves that are nearly flat, such as joined
          ' pieces, are still accepted.
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve must be planar for Area calculation")
          Return Nothing
        End If

        ' The curve overload takes no Compute flags, so every property is solved for curves
        ' regardless of which outputs exist.
        resultMassProp = AreaMassProperties.Compute(crvData, DocumentTolerance)
      End If

      If meshData IsNot Nothing Then
        ' Mesh and brep solves pass the flags so unrequested moments are skipped.
        resultMassProp = AreaMassProperties.Compute(meshData, ComputeArea, ComputeFirstMoments, ComputeSecondMoments, ComputeProductMoments)
      End If

      ' If more than one of the three were set, this later block overwrites the result, so brep
      ' takes precedence over mesh and mesh over curve.
      If brepData IsNot Nothing Then
        resultMassProp = AreaMassProperties.Compute(brepData, ComputeArea, ComputeFirstMoments, ComputeSecondMoments, ComputeProductMoments)
      End If

      If resultMassProp Is Nothing Then
        ' Also reached when a type matched nothing at all, since all three stay Nothing and no
        ' solve runs.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Area properties could not be solved on {0}.", geometry.TypeName))
      End If

      Return resultMassProp

    End Function

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      ' Pre-solve pass: the input is read without checking success and Compute is scheduled on a
      ' task with the cancellation token; no outputs are set in this pass.
      If InPreSolve Then

        'prepare inputs
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(Of IGH_GeometricGoo)(0, geometry)

        'Add a single task to this component
        TaskList.Add(Task.Run(Of AreaMassProperties)(
                       Function()
                         'return resultant data
                         Return Compute(geometry)

                       End Function, CancelToken))

        Return
      End If

      Dim massProp As AreaMassProperties = Nothing
      ' When no precomputed result is available, the input is read and solved synchronously; a
      ' missing input ends the solve with no outputs.
      If Not GetSolveResults(DA, massProp) Then

        'get inputs
        Dim geometry As IGH_GeometricGoo = Nothing
        If Not DA.GetData(Of IGH_GeometricGoo)(0, geometry) Then Return

        massProp = Compute(geometry)
      End If

      'output
      If massProp IsNot Nothing Then

        ' Each output is written only when present, matching the flags that limited the solve.
        If AreaIndex >= 0 Then DA.SetData(AreaIndex, massProp.Area)
        If AreaErrorIndex >= 0 Then DA.SetData(AreaErrorIndex, massProp.AreaError)
        If CentroidIndex >= 0 Then DA.SetData(CentroidIndex, massProp.Centroid)
        If CentroidErrorIndex >= 0 Then DA.SetData(CentroidErrorIndex, massProp.CentroidError)
        If InertiaIndex >= 0 Then DA.SetData(InertiaIndex, massProp.CentroidCoordinatesMomentsOfInertia)
        If InertiaErrorIndex >= 0 Then DA.SetData(InertiaErrorIndex, massProp.CentroidCoordinatesMomentsOfInertiaError)
        If SecondaryIndex >= 0 Then DA.SetData(SecondaryIndex, massProp.CentroidCoordinatesSecondMoments)
        If SecondaryErrorIndex >= 0 Then DA.SetData(SecondaryErrorIndex, massProp.CentroidCoordinatesSecondMomentsError)
        If GyrationIndex >= 0 Then DA.SetData(GyrationIndex, massProp.CentroidCoordinatesRadiiOfGyration)
      End If

    End Sub

    ''' <summary>
    ''' Combining tertiary and obscure places the component in the third panel section and hides it
    ''' from the main menu.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    ''' <summary>
    ''' This fixed identifier ties saved documents to this component, so it must not change.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{1EB7B856-EC7D-40B6-A76C-F216A11DF37C}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.AreaMoments_24x24
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Replaces a component identified by UpgradeFrom with one identified by UpgradeTo, keeping its
  ''' main wires.
  ''' </summary>
  Public Class AreaPropertiesUpgrader
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
      Get
        Return New Date(2023, 12, 26, 9, 17, 0)
      End Get
    End Property

    ''' <summary>
    ''' Component identifier that documents are upgraded away from.
    ''' </summary>
    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        Return New Guid("{2E205F24-9279-47b2-B414-D06DCD0B21A7}")
      End Get
    End Property

    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{86B28A7E-94D9-4791-8306-E13E10D5F8D5}")
      End Get
    End Property

    ''' <summary>
    ''' Sources and recipients are copied into lists before the swap, while the old parameters are
    ''' still reachable; only input 0 and outputs 0 and 1 are carried over, so any other wires are
    ''' not restored.
    ''' </summary>
    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
      Dim old As IGH_Component = TryCast(target, IGH_Component)
      If old Is Nothing Then Return Nothing

      'Temporary lists for holding source/recipient IDs.
      Dim allInputs As New List(Of IGH_Param)(old.Params.Input(0).Sources)
      Dim allArea As New List(Of IGH_Param)(old.Params.Output(0).Recipients)
      Dim allCentroid As New List(Of IGH_Param)(old.Params.Output(1).Recipients)

      'Create a new object
      Dim upgraded As IGH_Component = GH_UpgradeUtil.SwapComponents(old, UpgradeTo, False)
      ' Nothing is returned when the swap produces no component, and no wires are migrated.
      If upgraded Is Nothing Then Return Nothing

      'Migrate wires
      GH_UpgradeUtil.MigrateSources(allInputs, upgraded.Params.Input(0))
      ' Old output 0 maps to new output 0 and old output 1 to new output 1, so this mapping relies
      ' on the new component's first two outputs matching the old ones.
      GH_UpgradeUtil.MigrateRecipients(allArea, upgraded.Params.Output(0))
      GH_UpgradeUtil.MigrateRecipients(allCentroid, upgraded.Params.Output(1))

      Return upgraded
    End Function

  End Class

End Namespace
