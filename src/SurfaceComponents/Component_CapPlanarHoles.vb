' Two components that close holes in a Brep. Component_CapPlanarHoles fills only planar holes and
' reports an error when capping returns nothing. Component_CapHoles first caps planar holes, then
' joins the remaining naked edges into loops, builds a patch from each loop that is a polyline
' using Component_FragmentPatch.FragmentPatch, and joins each patch back in. Both pass an input
' that is already solid through untouched. For any Brep they change, both flip inward-facing
' solids and split kinky faces at the document angle tolerance, clamped to between 0.1 and 2
' degrees.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_CapPlanarHoles
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Cap Holes", "Cap", "Cap all planar holes in a Brep.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Brep to cap", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Capped Brep", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      Dim iBrep As Brep = Nothing
      If (Not DA.GetData(0, iBrep)) Then Return

      ' A solid has no open holes to cap, so the original is returned without flipping or face
      ' splitting.
      If iBrep.IsSolid Then
        ' Just pass it through
        DA.SetData(0, iBrep)
      Else
        Dim pBrep As Brep = iBrep.CapPlanarHoles(Me.DocumentTolerance)
        If (pBrep Is Nothing) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Capping algorithm failed to return a result.")
        Else
          If pBrep.SolidOrientation = BrepSolidOrientation.Inward Then
            pBrep.Flip()
          End If
          ' The clamp keeps the kink angle between 0.1 and 2 degrees, in radians; a document angle
          ' tolerance of 1 degree is used as is, while 5 degrees is reduced to 2.
          pBrep.Faces.SplitKinkyFaces(Rhino.RhinoMath.Clamp(Me.DocumentAngleTolerance, Rhino.RhinoMath.ToRadians(0.1), Rhino.RhinoMath.ToRadians(2)))
          DA.SetData(0, pBrep)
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
        Return New Guid("{B648D933-DDEA-4e75-834C-8F6F3793E311}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CapPlanarHoles_24x24
      End Get
    End Property

  End Class

  Public Class Component_CapHoles
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Cap Holes Ex", "CapEx", "Cap as many holes as possible in a Brep.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Brep to cap", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Capped Brep", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Caps", "C", "Number of caps added", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Solid", "S", "Value indicating whether capped brep is solid", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      Dim pBrep As Brep = Nothing
      If (Not DA.GetData(0, pBrep)) Then Return

      ' Already solid? Project done
      If (pBrep.IsSolid) Then
        DA.SetData(0, pBrep)
        DA.SetData(1, 0)
        DA.SetData(2, True)
        Return
      End If

      'Count the number of faces
      Dim nFaces As Integer = pBrep.Faces.Count

      ' Try to close planar holes
      ' 2014 02 3 You always want to cap planar holes
      Dim pTest As Brep = Nothing
      ' If planar capping fails, a copy of the original open Brep is kept and patching still runs.
      pTest = pBrep.CapPlanarHoles(Me.DocumentTolerance)
      If (Not pTest Is Nothing) Then
        pBrep = pTest
      Else
        pBrep = pBrep.DuplicateBrep()
      End If

      ' Caps first counts the faces added by planar capping; if capping failed, the duplicate has
      ' the same face count, so the count starts at 0.
      Dim nCaps As Integer = pBrep.Faces.Count - nFaces

      ' Ok, if still not closed, just pipe into a single face
      If (Not pBrep.IsSolid) Then

        'Try to use all available curves in a polySrf to close holes
        Dim Crvs As New List(Of Curve)
        ' Naked edges have only one adjacent face, so together they trace the boundaries of the
        ' holes that remain.
        For Each pEdge As Rhino.Geometry.BrepEdge In pBrep.Edges
          If (pEdge.Valence = EdgeAdjacency.Naked) Then
            Crvs.Add(pEdge)
          End If
        Next

        ' Joining the naked edges within the document tolerance turns each hole boundary into one
        ' curve, so one patch can be tried per hole.
        If Crvs.Count > 0 Then
          'JoinCurves
          Dim Crvs1 As Rhino.Geometry.Curve() = Rhino.Geometry.Curve.JoinCurves(Crvs, Me.DocumentTolerance)
          If Crvs1 IsNot Nothing AndAlso Crvs1.Length > 0 Then
            For Each crv As Curve In Crvs1
              Dim trimPoly As Polyline = Nothing

              ' Only loops made entirely of straight segments convert to a polyline; curved hole
              ' boundaries are skipped and stay open.
              Dim success As Boolean = crv.TryGetPolyline(trimPoly)
              If Not success Then
                Continue For
              End If

              Dim trimBrep As Brep = Component_FragmentPatch.FragmentPatch(trimPoly)
              If trimBrep Is Nothing Then
                Continue For
              End If

              'add try brep
              Dim TryNewBrep() As Brep = Brep.JoinBreps(New Brep() {pBrep, trimBrep}, 1.0E-06)
              ' A patch is kept only when joining at the fixed 1e-6 tolerance yields exactly one
              ' Brep; if the result is two or more pieces, the patch did not connect, and pBrep
              ' and the cap count stay as they were.
              If TryNewBrep IsNot Nothing AndAlso TryNewBrep.Length = 1 Then
                nCaps += 1
                pBrep = TryNewBrep(0)
              End If
            Next
          End If
        End If
      End If

      ' Flipping and kink splitting apply to whatever was produced, solid or not, before the three
      ' outputs are set.
      If pBrep.SolidOrientation = BrepSolidOrientation.Inward Then
        pBrep.Flip()
      End If
      pBrep.Faces.SplitKinkyFaces(Rhino.RhinoMath.Clamp(Me.DocumentAngleTolerance, Rhino.RhinoMath.ToRadians(0.1), Rhino.RhinoMath.ToRadians(2)))
      DA.SetData(0, pBrep)
      DA.SetData(1, nCaps)
      ' Solid is read after patching, so it describes the final Brep rather than the input.
      DA.SetData(2, pBrep.IsSolid)

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{F6409A9C-3D2A-4B14-9F2C-E3C3F2CB72F8}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.CapHoles_24x24
      End Get
    End Property
  End Class

End Namespace
