' Exposes Rhino's area mass properties as a Grasshopper component, and adds an upgrader that swaps
' one component for another while keeping its wires. The component reads one geometry item and
' turns it into AreaMassProperties through the inherited Compute. It does this either on a
' background task during the pre-solve pass, or inline when no stored result is returned. It then
' writes each value to whichever outputs exist. Output positions come from a shared
' variable-parameter server, so they are looked up through index properties rather than fixed
' numbers.
Imports System.Drawing
Imports System.Threading.Tasks

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports Rhino.Geometry

Namespace AnalysisComponents
  Public Class Component_AreaProperties
    Inherits Component_AreaMoments

    ''' <summary>
    ''' Shared templates for one geometry input and nine outputs, each value followed by its error
    ''' except gyration, and every output is optional.
    ''' </summary>
    Private Shared ReadOnly _VariableParams As GH_ComponentVariableParamServer = New GH_ComponentVariableParamServer(
      New IGH_Param() {
        New Param_Geometry() With {
          .Name = "Geometry",
          .NickName = "G",
          .Description = "Brep, mesh or planar closed curve for area computation"
          }
        },
      New IGH_Param() {
        New Param_Number() With {
          .Name = "Area",
          .NickName = "A",
          .Description = "Area of geometry",
          .Optional = True
          },
        New Param_Number() With {
          .Name = "Area (error)",
          .NickName = "A±",
          .Description = "Errors on volume",
          .Optional = True
        },
        New Param_Point() With {
          .Name = "Centroid",
          .NickName = "C",
          .Description = "Area centroid of geometry",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Centroid (error)",
          .NickName = "C±",
          .Description = "Errors on centroid of geometry",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Inertia",
          .NickName = "I",
          .Description = "Moments of inertia on the world coordinates axes",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Inertia (error)",
          .NickName = "I±",
          .Description = "Errors on Moments of inertia",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Secondary",
          .NickName = "S",
          .Description = "Secondary moments of inertia on the world coordinates axes",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Secondary (error)",
          .NickName = "S±",
          .Description = "Errors on Secondary moments",
          .Optional = True
          },
        New Param_Vector() With {
          .Name = "Gyration",
          .NickName = "G",
          .Description = "Radii of gyration on the world coordinates axes",
          .Optional = True}
        })


    Public Sub New()
      MyBase.New("Area", "Area", "Solve area properties for breps, meshes and planar closed curves.", "Surface", "Analysis")
    End Sub

    ''' <summary>
    ''' Hands the shared templates to the inherited variable-parameter logic.
    ''' </summary>
    Friend Overrides ReadOnly Property VariableParams As GH_ComponentVariableParamServer
      Get
        Return _VariableParams
      End Get
    End Property

    ''' <summary>
    ''' Only Area (template 0) and Centroid (template 2) are registered, so a fresh component shows
    ''' two outputs. CreateTwinParam gives each instance its own parameter instead of the static
    ''' template object.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(0)))
      pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(2)))
    End Sub

    ''' <summary>
    ''' With pre-solving, this runs twice per item. The first pass queues a Compute task tied to
    ''' CancelToken and outputs nothing, and the later pass collects the result.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(GeometryIndex, geometry)
        TaskList.Add(Task.Run(Function() Compute(geometry), CancelToken))
        Return
      End If

      Dim area As AreaMassProperties = Nothing


      ' When GetSolveResults returns no stored result, the geometry is read and computed
      ' synchronously. If no geometry item arrives, all outputs are left empty.
      If Not GetSolveResults(DA, area) Then

        Dim geometry As IGH_GeometricGoo = Nothing
        If Not DA.GetData(GeometryIndex, geometry) Then Return
        area = Compute(geometry)
      End If

      ' A Nothing result writes no output at all.
      If area IsNot Nothing Then

        ' A negative index is skipped, so only outputs present on the component are written. For
        ' example, with just the default Area and Centroid outputs, only those two checks pass.
        If AreaIndex >= 0 Then DA.SetData(AreaIndex, area.Area)
        If AreaErrorIndex >= 0 Then DA.SetData(AreaErrorIndex, area.AreaError)

        If CentroidIndex >= 0 Then DA.SetData(CentroidIndex, area.Centroid)
        If CentroidErrorIndex >= 0 Then DA.SetData(CentroidErrorIndex, area.CentroidError)

        If InertiaIndex >= 0 Then DA.SetData(InertiaIndex, area.WorldCoordinatesMomentsOfInertia)
        If InertiaErrorIndex >= 0 Then DA.SetData(InertiaErrorIndex, area.WorldCoordinatesMomentsOfInertiaError)

        If SecondaryIndex >= 0 Then DA.SetData(SecondaryIndex, area.WorldCoordinatesSecondMoments)
        If SecondaryErrorIndex >= 0 Then DA.SetData(SecondaryErrorIndex, area.WorldCoordinatesSecondMomentsError)

        If GyrationIndex >= 0 Then DA.SetData(GyrationIndex, area.WorldCoordinatesRadiiOfGyration)

      End If

    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    ''' <summary>
    ''' Grasshopper identifies this component type in saved definitions by this GUID, so changing it
    ''' stops existing files from finding it.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{86B28A7E-94D9-4791-8306-E13E10D5F8D5}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.AreaProperties_24x24
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Replaces a component with the one identified by UpgradeTo, carrying over its geometry input
  ''' wires and five of its output wires.
  ''' </summary>
  Public Class VolumeMomentsPropertiesUpgrader
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
      Get
        Return New Date(2024, 1, 23, 11, 42, 0)
      End Get
    End Property

    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        Return New Guid("{4B5F79E1-C2B3-4b9c-B97D-470145A3CA74}")
      End Get
    End Property

    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{2E685FD9-7B8F-461B-B330-44857B099937}")
      End Get
    End Property

    ''' <summary>
    ''' Connections are copied into new lists before SwapComponents, because the old component is
    ''' replaced by the swap. Old outputs 0, 1, 2, 4 and 6 map to new outputs 0 through 4.
    ''' Recipients of old outputs 3 and 5 are not carried over.
    ''' </summary>
    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade

      Dim component = TryCast(target, IGH_Component)
      ' A target that is not a component is left as it is by returning Nothing.
      If component Is Nothing Then Return Nothing

      ' Get all connections to Input Parameters
      Dim geometrySources As New List(Of IGH_Param)(component.Params.Input(0).Sources)

      ' Get all connections to Output Parameters
      Dim volumeRecipients As New List(Of IGH_Param)(component.Params.Output(0).Recipients)
      Dim centroidRecipients As New List(Of IGH_Param)(component.Params.Output(1).Recipients)
      Dim inertiaRecipients As New List(Of IGH_Param)(component.Params.Output(2).Recipients)
      Dim secondaryRecipients As New List(Of IGH_Param)(component.Params.Output(4).Recipients)
      Dim gyrationRecipients As New List(Of IGH_Param)(component.Params.Output(6).Recipients)

      ' Get the replacement component
      Dim newcomponent = GH_UpgradeUtil.SwapComponents(component, Me.UpgradeTo, False)
      ' A failed swap returns Nothing before any wire is moved.
      If newcomponent Is Nothing Then Return Nothing

      ' Rewire inputs from original component
      GH_UpgradeUtil.MigrateSources(geometrySources, newcomponent.Params.Input(0))

      ' The lists are reattached in order. For example, whatever listened to old output 4 now
      ' listens to new output 3, and old output 6 feeds new output 4.
      GH_UpgradeUtil.MigrateRecipients(volumeRecipients, newcomponent.Params.Output(0))
      GH_UpgradeUtil.MigrateRecipients(centroidRecipients, newcomponent.Params.Output(1))
      GH_UpgradeUtil.MigrateRecipients(inertiaRecipients, newcomponent.Params.Output(2))
      '3
      GH_UpgradeUtil.MigrateRecipients(secondaryRecipients, newcomponent.Params.Output(3))
      '4
      GH_UpgradeUtil.MigrateRecipients(gyrationRecipients, newcomponent.Params.Output(4))

      Return newcomponent

    End Function

  End Class

End Namespace
