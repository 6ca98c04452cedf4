' A Grasshopper component that computes volume mass properties (volume, centroid, moments of
' inertia, secondary moments, radii of gyration and their errors) for breps, surfaces, meshes,
' boxes and other convertible geometry. BeforeSolveInstance resolves where each input and output
' currently sits, and the Compute flags derive from those positions which moment orders
' VolumeMassProperties must solve. SolveInstance runs in two passes: the pre-solve pass queues
' Compute on tasks, and the later pass takes each result, or computes it directly, and writes only
' to outputs that exist. An upgrader swaps an older component for another one and rewires its
' first input and first two outputs.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

Namespace AnalysisComponents

  Public Class Component_VolumeMoments
    Inherits MassPropertiesComponent(Of VolumeMassProperties)

    ''' <summary>
    ''' Templates shared by all instances: one geometry input and nine outputs laid out as
    ''' value/error pairs at even/odd positions (0–7), with Gyration alone at position 8 and no
    ''' error twin.
    ''' </summary>
    Private Shared ReadOnly _VariableParams As New GH_ComponentVariableParamServer(
      New IGH_Param() {
        New Param_Geometry() With {
          .Name = "Geometry",
          .NickName = "G",
          .Description = "Closed brep or mesh for volume computation"
        }
      },
      New IGH_Param() {
        New Param_Number() With {
          .Name = "Volume",
          .NickName = "V",
          .Description = "Volume of geometry",
          .Optional = True
        },
        New Param_Number() With {
          .Name = "Volume (error)",
          .NickName = "V±",
          .Description = "Error on Volume of geometry",
          .Optional = True
        },
        New Param_Point() With {
          .Name = "Centroid",
          .NickName = "C",
          .Description = "Volume centroid of geometry",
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
          .Description = "Moments of inertia around the centroid",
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
          .Description = "Secondary moments of inertia around the centroid",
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
          .Description = "Radii of gyration",
          .Optional = True
        }
      }
    )

    ''' <summary>
    ''' Lets derived components reuse this solving logic under their own names and placement.
    ''' </summary>
    Protected Sub New(
      ByVal name As String,
      ByVal nickname As String,
      ByVal description As String,
      ByVal category As String,
      ByVal subCategory As String)

      MyBase.New(name, nickname, description, category, subCategory)
    End Sub

    Public Sub New()
      MyBase.New(
        "Volume Moments",
        "VMoments",
        "Solve volume properties for closed breps and meshes.",
        "Surface",
        "Analysis"
      )
    End Sub

    Friend Overrides ReadOnly Property VariableParams As GH_ComponentVariableParamServer
      Get
        Return _VariableParams
      End Get
    End Property

    ''' <summary>
    ''' Registers only the even positions: Volume, Centroid, Inertia, Secondary and Gyration, so a
    ''' new component shows five outputs and no odd-position error outputs are created here.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      For i As Integer = 0 To VariableParams.Output.Length - 1
        If i Mod 2 = 0 Then
          pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(i)))
        End If
      Next
    End Sub

    ''' <summary>
    ''' A value of -1 means the parameter is currently absent; every index is refreshed before each
    ''' solve.
    ''' </summary>
    Public Property GeometryIndex As Integer = -1
    Public Property VolumeIndex As Integer = -1
    Public Property VolumeErrorIndex As Integer = -1
    Public Property CentroidIndex As Integer = -1
    Public Property CentroidErrorIndex As Integer = -1
    Public Property InertiaIndex As Integer = -1
    Public Property InertiaErrorIndex As Integer = -1
    Public Property SecondaryIndex As Integer = -1
    Public Property SecondaryErrorIndex As Integer = -1
    Public Property GyrationIndex As Integer = -1

    Protected Overrides Sub BeforeSolveInstance()
      ' Lookups go by each template's Name, so two templates that share a Name, or a Name changed
      ' in only one place, would map outputs to the wrong slot.
      GeometryIndex = Params.IndexOfInputParam(VariableParams.Input(0).Name)
      VolumeIndex = Params.IndexOfOutputParam(VariableParams.Output(0).Name)
      VolumeErrorIndex = Params.IndexOfOutputParam(VariableParams.Output(1).Name)
      CentroidIndex = Params.IndexOfOutputParam(VariableParams.Output(2).Name)
      CentroidErrorIndex = Params.IndexOfOutputParam(VariableParams.Output(3).Name)
      InertiaIndex = Params.IndexOfOutputParam(VariableParams.Output(4).Name)
      InertiaErrorIndex = Params.IndexOfOutputParam(VariableParams.Output(5).Name)
      SecondaryIndex = Params.IndexOfOutputParam(VariableParams.Output(6).Name)
      SecondaryErrorIndex = Params.IndexOfOutputParam(VariableParams.Output(7).Name)
      GyrationIndex = Params.IndexOfOutputParam(VariableParams.Output(8).Name)
      ' The base call runs after the indices are set, so the whole solve sees the current layout.
      MyBase.BeforeSolveInstance()
    End Sub

    ''' <summary>
    ''' Volume is only solved when one of its own outputs exists; no other flag turns it on.
    ''' </summary>
    Public ReadOnly Property ComputeVolume As Boolean
      Get
        Return VolumeIndex >= 0 OrElse VolumeErrorIndex >= 0
      End Get
    End Property

    ''' <summary>
    ''' The flags cascade: with only the Gyration output present, ComputeProductMoments is True,
    ''' which makes ComputeSecondMoments True, which makes this True, while ComputeVolume stays
    ''' False.
    ''' </summary>
    Public ReadOnly Property ComputeFirstMoments As Boolean
      Get
        Return ComputeSecondMoments OrElse CentroidIndex >= 0 OrElse CentroidErrorIndex >= 0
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
    ''' Returns Nothing for a null input without any message; conversion tries brep, then surface,
    ''' then mesh, then box, then generic conversion.
    ''' </summary>
    Public Function Compute(ByVal geometry As IGH_GeometricGoo) As VolumeMassProperties
      If geometry Is Nothing Then
        Return Nothing
      End If

      Dim brep As Brep = Nothing
      Dim mesh As Mesh = Nothing
      Dim boxMesh As Mesh = Nothing

      Dim ghBrep As Types.GH_Brep = TryCast(geometry, Types.GH_Brep)
      If ghBrep IsNot Nothing AndAlso ghBrep.Value IsNot Nothing Then
        brep = ghBrep.Value
      Else
        Dim ghSurface As Types.GH_Surface = TryCast(geometry, Types.GH_Surface)
        If ghSurface IsNot Nothing AndAlso ghSurface.Value IsNot Nothing Then
          ' A surface's value is passed on as a brep, so it follows the brep path, including the
          ' solid check.
          brep = ghSurface.Value
        Else
          Dim ghMesh As Types.GH_Mesh = TryCast(geometry, Types.GH_Mesh)
          If ghMesh IsNot Nothing AndAlso ghMesh.Value IsNot Nothing Then
            mesh = ghMesh.Value
          Else
            Dim ghBox As Types.GH_Box = TryCast(geometry, Types.GH_Box)
            ' Only a valid box is meshed here, and the GoTo then skips generic conversion; an
            ' invalid box falls through to GH_Convert instead.
            If ghBox IsNot Nothing Then
              If ghBox.Value.IsValid Then
                boxMesh = ghBox.Mesh()
                GoTo SkipConversions
              End If
            End If

            ' If the brep conversion fails, a mesh conversion is tried; if both fail, brep and
            ' mesh stay Nothing and the error below is raised.
            If Not GH_Convert.ToBrep(geometry, brep, GH_Conversion.Both) Then
              GH_Convert.ToMesh(geometry, mesh, GH_Conversion.Both)
            End If
          End If
        End If
      End If

SkipConversions:

      Dim massProperties As VolumeMassProperties = Nothing
      If boxMesh IsNot Nothing Then
        ' The box mesh was created in this method, so it is disposed after use; breps and meshes
        ' taken from the input are not.
        Using boxMesh
          massProperties = VolumeMassProperties.Compute(boxMesh, ComputeVolume, ComputeFirstMoments, ComputeSecondMoments, ComputeProductMoments)
        End Using
      Else
        If mesh IsNot Nothing Then
          ' An open mesh only triggers a warning; the properties are still computed and returned.
          If Not mesh.IsSolid Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for open meshes.")
          massProperties = VolumeMassProperties.Compute(mesh, ComputeVolume, ComputeFirstMoments, ComputeSecondMoments, ComputeProductMoments)
        ElseIf brep IsNot Nothing Then
          If Not brep.IsSolid Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for open breps.")
          massProperties = VolumeMassProperties.Compute(brep, ComputeVolume, ComputeFirstMoments, ComputeSecondMoments, ComputeProductMoments)
        End If
      End If
      ' Covers both failed conversion and a Nothing result from VolumeMassProperties.Compute;
      ' geometry cannot be null here because of the early return.
      If massProperties Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"Volume properties could not be solved on {geometry.TypeName}.")
      End If

      Return massProperties
    End Function

    ''' <summary>
    ''' In the pre-solve pass, a missing input leaves geometry as Nothing, so that task returns
    ''' Nothing and no error message is added.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(GeometryIndex, geometry)
        ' The lambda captures this iteration's local geometry, and the task reads the Compute
        ' flags from the indices set in BeforeSolveInstance.
        TaskList.Add(Task.Run(Of VolumeMassProperties)(Function() Compute(geometry), CancelToken))
        Return
      End If

      Dim massProperties As VolumeMassProperties = Nothing
      ' When no queued result is available, the same Compute runs synchronously, after a missing
      ' input has ended the solve early.
      If Not GetSolveResults(DA, massProperties) Then
        Dim geometry As IGH_GeometricGoo = Nothing
        If Not DA.GetData(GeometryIndex, geometry) Then
          Return
        End If
        massProperties = Me.Compute(geometry)
      End If
      ' A Nothing result leaves every output empty; otherwise each value is set only where its
      ' output exists, matching the flags that limited what was solved.
      If massProperties IsNot Nothing Then
        If VolumeIndex >= 0 Then DA.SetData(VolumeIndex, massProperties.Volume)
        If VolumeErrorIndex >= 0 Then DA.SetData(VolumeErrorIndex, massProperties.VolumeError)
        If CentroidIndex >= 0 Then DA.SetData(CentroidIndex, massProperties.Centroid)
        If CentroidErrorIndex >= 0 Then DA.SetData(CentroidErrorIndex, massProperties.CentroidError)
        If InertiaIndex >= 0 Then DA.SetData(InertiaIndex, massProperties.CentroidCoordinatesMomentsOfInertia)
        If InertiaErrorIndex >= 0 Then DA.SetData(InertiaErrorIndex, massProperties.CentroidCoordinatesMomentsOfInertiaError)
        If SecondaryIndex >= 0 Then DA.SetData(SecondaryIndex, massProperties.CentroidCoordinatesSecondMoments)
        If SecondaryErrorIndex >= 0 Then DA.SetData(SecondaryErrorIndex, massProperties.CentroidCoordinatesSecondMomentsError)
        If GyrationIndex >= 0 Then DA.SetData(GyrationIndex, massProperties.CentroidCoordinatesRadiiOfGyration)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Places the component in the tertiary section, combined with the obscure flag.
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{2E685FD9-7B8F-461B-B330-44857B099937}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.VolumeMoments_24x24
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Replaces a component with the UpgradeFrom id by one with the UpgradeTo id, carrying over only
  ''' some of its wiring.
  ''' </summary>
  Public Class VolumePropertiesUpgrader
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
      Get
        Return New Date(2024, 1, 23, 11, 24, 0)
      End Get
    End Property
    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        Return New Guid("{224F7648-5956-4b26-80D9-8D771F3DFD5D}")
      End Get
    End Property
    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{7C0523E8-79C9-45A2-8777-CF0D46BC5432}")
      End Get
    End Property

    Public Function Upgrade(ByVal target As IGH_DocumentObject, ByVal document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
      Dim original As IGH_Component = TryCast(target, IGH_Component)
      ' Targets that are not components cannot be upgraded, and Nothing is returned.
      If original Is Nothing Then Return Nothing

      ' Capture current connections
      Dim input = New List(Of IGH_Param)(original.Params.Input(0).Sources)
      ' Connections are copied into new lists before the swap, because afterwards they are read
      ' from the original and moved onto the replacement.
      Dim outputVolume = New List(Of IGH_Param)(original.Params.Output(0).Recipients)
      Dim outputCentroid = New List(Of IGH_Param)(original.Params.Output(1).Recipients)

      ' A failed swap returns Nothing and leaves the captured connections unused.
      Dim replacement As IGH_Component = GH_UpgradeUtil.SwapComponents(original, UpgradeTo, False)
      If replacement Is Nothing Then Return Nothing

      ' Migrating connections
      GH_UpgradeUtil.MigrateSources(input, replacement.Params.Input(0))
      ' Only the first input and the first two outputs are rewired; any wires on other parameters
      ' are not carried over.
      GH_UpgradeUtil.MigrateRecipients(outputVolume, replacement.Params.Output(0))
      GH_UpgradeUtil.MigrateRecipients(outputCentroid, replacement.Params.Output(1))

      Return replacement
    End Function
  End Class

End Namespace
