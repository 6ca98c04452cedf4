' Replaces components whose id is UpgradeFrom with Component_Sweep2, whose ComponentGuid equals
' UpgradeTo. Upgrade returns Nothing for targets that are not components. Otherwise it relies on
' SwapComponents alone, with no explicit source or recipient migration of the kind the pipe
' upgraders perform.
Imports Grasshopper.Kernel
Namespace SurfaceComponents
  Public Class Sweep2Upgrader
    Implements IGH_UpgradeObject

    ReadOnly Property UpgradeFrom() As Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeFrom
      Get
        Return New Guid("{F2935F94-8E47-45df-919B-797044C1BACD}")
      End Get
    End Property
    ReadOnly Property UpgradeTo() As Guid Implements Grasshopper.Kernel.IGH_UpgradeObject.UpgradeTo
      Get
        Return New Guid("{75164624-395A-4d24-B60B-6BF91CAB0194}")
      End Get
    End Property

    ReadOnly Property Version() As Date Implements Grasshopper.Kernel.IGH_UpgradeObject.Version
      Get
        Return New Date(2012, 12, 6, 12, 30, 0)
      End Get
    End Property

    Function Upgrade(ByVal target As Grasshopper.Kernel.IGH_DocumentObject, ByVal document As Grasshopper.Kernel.GH_Document) As Grasshopper.Kernel.IGH_DocumentObject Implements Grasshopper.Kernel.IGH_UpgradeObject.Upgrade
      Dim source = TryCast(target, IGH_Component)
      If source Is Nothing Then
        Return Nothing
      End If

      ' SwapComponents is called without the extra Boolean argument that the pipe upgraders pass,
      ' and its result is returned as is.
      Return GH_UpgradeUtil.SwapComponents(source, UpgradeTo)
    End Function
  End Class
End Namespace
