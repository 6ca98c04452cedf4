' Tests each geometry in one list against all the others in that list and reports, per item,
' whether it collides and with which item. For each non-null item it copies the list and blanks
' that item's own slot. It passes the copy to Component_CollisionOneToMany.Collide, which returns
' the first colliding index or -1. The boolean output is that result being zero or more. All calls
' share one message list, and its contents become warnings after the loop. Both outputs keep one
' entry per input item, in input order.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace AnalysisComponents
Public Class Component_CollisionManyToMany
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Collision Many|Many", "ColMM", "Test for many|many collision between objects", "Intersect", "Physical")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.CollisionManyMany_24x24
        End Get
    End Property
    Public Overrides ReadOnly Property Exposure As GH_Exposure
        Get
            Return GH_Exposure.quarternary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
        Get
            Return New Guid("{2168853C-ACD8-4a63-9C9B-ECDE9E239EAE}")
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
        pManager.AddGeometryParameter("Colliders", "C", "Objects for collision", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
        pManager.AddBooleanParameter("Collision", "C", "True if object at this index collides with any of the other objects", GH_ParamAccess.list)
        pManager.AddIntegerParameter("Indices", "I", "Index of object in set which collided with the object at this index", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim colliders As New List(Of IGH_GeometricGoo)
        If DA.GetDataList(0, colliders) = False Then
            Return
        End If

        Dim messages As New List(Of String)
        Dim colTests As New List(Of Boolean)
        Dim colIndex As New List(Of Integer)

        ' An empty list produces no output. A single item gets False and -1 directly, because
        ' after blanking its own slot Collide would see no defined obstacles and add a warning.
        If colliders.Count = 0 Then
            Return
        ElseIf colliders.Count = 1 Then
            colTests.Add(False)
            colIndex.Add(-1)
        Else
            For i As Integer = 0 To colliders.Count - 1
                Dim collider As IGH_GeometricGoo = colliders(i)
                ' Null entries still get False and -1, so that output index i always matches input
                ' index i.
                If collider Is Nothing Then
                    colTests.Add(False)
                    colIndex.Add(-1)
                Else
                    Dim obst As New List(Of IGH_GeometricGoo)(colliders)
                    ' The own slot is set to Nothing rather than removed, so returned indices stay
                    ' input indices. With three items, item 1 is tested against [c0, Nothing, c2],
                    ' and a hit on c2 yields 2. Collide skips null obstacles.
                    obst(i) = Nothing
                    Dim result As Integer = Component_CollisionOneToMany.Collide(collider, obst, messages)
                    colTests.Add(result >= 0)
                    colIndex.Add(result)
                End If
            Next
        End If

        For Each m As String In messages
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, m)
        Next

        DA.SetDataList(0, colTests)
        DA.SetDataList(1, colIndex)
    End Sub

End Class
End Namespace
