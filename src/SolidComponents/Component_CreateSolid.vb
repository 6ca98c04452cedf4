' Builds a closed solid from a set of boundary surfaces and outputs a single Brep. SolveInstance
' drops null items, passes the rest to Brep.CreateSolid at document tolerance and, when several
' solids come back, keeps the one with the most faces.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SolidComponents
  Public Class Component_CreateSolid
    Inherits GH_Component

#Region "Class Constructor"

    Public Sub New()
      MyBase.New("Boundary Volume", "BVol", "Create a closed polysurface from boundary surfaces", "Intersect", "Shape")
    End Sub

#End Region

#Region "Component Properties"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New System.Guid("{B57BF805-046A-4360-AD76-51AEDDFE9720}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.CreateSolid_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary Or GH_Exposure.obscure
      End Get
    End Property

#End Region

#Region "Parameter Management"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Boundaries", "B", "Boundary surfaces", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Solid", "S", "Solid volume", GH_ParamAccess.item)
    End Sub

#End Region

#Region "Processing"

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      Dim breps As New List(Of Brep)
      If Not DA.GetDataList(0, breps) Then Return

      ' Walking backwards stops RemoveAt from shifting items that have not been checked yet;
      ' walking forwards, two nulls in a row would leave the second one in place.
      For i As Integer = breps.Count - 1 To 0 Step -1
        If breps(i) Is Nothing Then
          breps.RemoveAt(i)
        End If
      Next

      If breps.Count = 0 Then Return

      ' CreateSolid can return several solids from one set of boundaries; a Nothing or empty
      ' result is reported as a warning below.
      Dim solids() As Brep = Brep.CreateSolid(breps, DocumentTolerance())

      If solids Is Nothing OrElse solids.Length = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boundaries did not define a valid solid")
        Return
      End If

      Dim result As Brep = Nothing
      Dim fcount As Integer = 0

      ' The strict greater-than keeps the earliest solid on a tie: given solids with 6, 9 and 9
      ' faces, the first 9-face solid wins. If every entry is Nothing, result stays Nothing and
      ' that is what gets output.
      For Each solid As Brep In solids
        If Not solid Is Nothing Then
          ' Pick the solid with most faces
          If solid.Faces.Count > fcount Then
            fcount = solid.Faces.Count
            result = solid
          End If
        End If
      Next

      DA.SetData(0, result)

    End Sub

#End Region

  End Class
End Namespace
