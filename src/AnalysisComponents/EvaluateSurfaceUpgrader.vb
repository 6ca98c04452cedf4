' Registers a document upgrade from the component with the CorrectFrame flag, identified by its
' ComponentGuid in UpgradeFrom, to the five-output surface evaluator named in UpgradeTo. Upgrade
' swaps the component and moves its wires across. Inputs and the point and normal outputs keep
' their indices, while the frame output moves from index 2 to index 4.
Imports System

Imports Grasshopper.Kernel

Namespace AnalysisComponents
  Public Class EvaluateSurfaceUpgrader
    Implements IGH_UpgradeObject
    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
      Get
        Return New Date(2017, 9, 12, 11, 39, 0)
      End Get
    End Property
    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        Return New Guid("{AA1DC107-70DE-473e-9636-836030160FC3}")
      End Get
    End Property
    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{353B206E-BDE5-4F02-A913-B3B8A977D4B9}")
      End Get
    End Property
    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
      'utility function will swap the old and new components. Can be found in: Grasshopper.Kernel.GH_UpgradeUtil
      Dim old As IGH_Component = TryCast(target, IGH_Component)
      ' A target that is not a component yields Nothing, as does a failed swap below.
      If old Is Nothing Then Return Nothing

      ' The wire lists are copied before SwapComponents, so the rewiring works from the
      ' connections held by the old component.
      Dim srfsources As New List(Of IGH_Param)(old.Params.Input(0).Sources)
      Dim ptsources As New List(Of IGH_Param)(old.Params.Input(1).Sources)
      Dim ptrecipient As New List(Of IGH_Param)(old.Params.Output(0).Recipients)
      Dim nmlrecipient As New List(Of IGH_Param)(old.Params.Output(1).Recipients)
      Dim frmrecipient As New List(Of IGH_Param)(old.Params.Output(2).Recipients)
      Dim c As IGH_Component = GH_UpgradeUtil.SwapComponents(old, UpgradeTo, False)
      If c Is Nothing Then Return Nothing

      GH_UpgradeUtil.MigrateSources(srfsources, c.Params.Input(0))
      GH_UpgradeUtil.MigrateSources(ptsources, c.Params.Input(1))
      GH_UpgradeUtil.MigrateRecipients(ptrecipient, c.Params.Output(0))
      GH_UpgradeUtil.MigrateRecipients(nmlrecipient, c.Params.Output(1))
      ' Old output 2 (the frame) maps to new output 4. The new U and V outputs at indices 2 and 3
      ' start with no recipients.
      GH_UpgradeUtil.MigrateRecipients(frmrecipient, c.Params.Output(4))

      Return c
    End Function
  End Class
End Namespace
