' Joins a list of Breps into as few Breps as possible within the document tolerances and reports,
' for each result, whether it is a closed solid. Null items are dropped first. An empty list
' produces no output. A single Brep skips joining and is passed straight through with its solid
' flag, while two or more go through Brep.JoinBreps. Breps and Closed are parallel lists, so item
' i of Closed describes item i of Breps.
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_BrepJoin
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Brep Join", "Join", "Join a number of Breps together", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Breps", "B", "Breps to join", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Breps", "B", "Joined Breps", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Closed", "C", "Closed flag for each resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim brepGoos As New List(Of GH_Brep)
      If (DA.GetDataList(0, brepGoos)) Then
        Dim breps As New List(Of Brep)
        Dim gh_closed As New List(Of GH_Boolean)
        For Each brepGoo As GH_Brep In brepGoos
          If (Not brepGoo Is Nothing) Then breps.Add(brepGoo.Value)
        Next
        ' Every input item was null, so both outputs stay empty.
        If breps.Count = 0 Then Return

        ' Joining needs at least two pieces, so a single Brep is returned as given, without the
        ' orientation check that joined results get.
        If breps.Count = 1 Then
          '2015 09 29 give it a go
          Dim closed As Boolean = breps(0).IsSolid()
          gh_closed.Add(New GH_Boolean(closed))
          DA.SetDataList(0, breps)
          DA.SetDataList(1, gh_closed)
          Return
        End If

        Dim rc() As Brep = Brep.JoinBreps(breps, DocumentTolerance(), Me.DocumentAngleTolerance)

        ' A null array from the join is reported as an error, and both outputs are left empty.
        If rc Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep join operation failed")
          Return
        End If

        If (Not rc Is Nothing) AndAlso (rc.Length > 0) Then
          For Each joined As Brep In rc
            If joined.IsSolid Then
              gh_closed.Add(New GH_Boolean(True))
              ' Closed results whose normals point inward are flipped, so every solid that comes
              ' out of the join faces outward.
              If joined.SolidOrientation = BrepSolidOrientation.Inward Then
                joined.Flip()
              End If
            Else
              gh_closed.Add(New GH_Boolean(False))
            End If
          Next
          DA.SetDataList(0, rc)
          DA.SetDataList(1, gh_closed)
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{1ADDCC85-B04E-46e6-BD4A-6F6C93BF7EFD}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.JoinBreps_24x24
      End Get
    End Property

  End Class

End Namespace
