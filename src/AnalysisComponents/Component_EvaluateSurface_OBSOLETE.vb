' Outputs the point, normal and frame at one {uv} parameter on the first face of a surface. A
' CorrectFrame flag decides whether the frame is flipped on faces with reversed orientation. New
' instances start with the flag True. Read resets it to False and restores True only when the
' saved data holds the key, so data saved without the key loads with the flag off. While the flag
' is off, BeforeSolveInstance shows "Legacy Frame", frames on reversed faces are flipped, and the
' context menu offers an item that turns the flag on and recomputes.
Imports System

Imports Grasshopper.Kernel
Imports Rhino.Geometry


Namespace AnalysisComponents
  Public Class Component_EvaluateSurface_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Evaluate Surface", "EvalSrf", "Evaluate local surface properties at a {uv} coordinate.", "Surface", "Analysis")
      CorrectFrame = True
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "uv", "{uv} coordinate to evaluate", GH_ParamAccess.item)
      pManager.HideParameter(1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("Point", "P", "Point at {uv}", GH_ParamAccess.item)
      pManager.AddVectorParameter("Normal", "N", "Normal at {uv}", GH_ParamAccess.item)
      pManager.AddPlaneParameter("Frame", "F", "Frame at {uv}", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' The message is refreshed before every solve, so it tracks the current flag value.
    ''' </summary>
    Protected Overrides Sub BeforeSolveInstance()
      If Not CorrectFrame Then
        Me.Message = "Legacy Frame"
      Else
        Me.Message = Nothing
      End If
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim srf As Brep = Nothing
      Dim UV As Point3d = Point3d.Unset
      If DA.GetData(0, srf) AndAlso DA.GetData(1, UV) Then

        'pt evaluation
        Dim ptUV As Point3d = srf.Faces(0).PointAt(UV.X, UV.Y)

        'normal evaluation
        Dim nrmUV As Vector3d = srf.Faces(0).NormalAt(UV.X, UV.Y)

        'plane evaluation
        Dim frmUV As Plane
        If Not srf.Faces(0).FrameAt(UV.X, UV.Y, frmUV) Then _
         frmUV = New Plane(ptUV, nrmUV)

        ' Return values
        If Not CorrectFrame AndAlso srf.Faces(0).OrientationIsReversed Then
          frmUV.Flip()
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "The current frame has not been flipped.")
        End If

        If ptUV.IsValid Then DA.SetData(0, ptUV)
        If nrmUV.IsValid Then DA.SetData(1, nrmUV)
        ' The frame goes to output 2 here; the upgrader moves its recipients to output 4 of the
        ' replacement component.
        If frmUV.IsValid Then DA.SetData(2, frmUV)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{AA1DC107-70DE-473e-9636-836030160FC3}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.EvalSurface_24x24
      End Get
    End Property
#Region "Correct frame"
    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As Windows.Forms.ToolStripDropDown)
      ' The menu item exists only while the flag is False, so it disappears once clicked.
      If Not CorrectFrame Then
        GH_DocumentObject.Menu_AppendItem(menu, "Correct frame", AddressOf CorrectFrameClicked).ToolTipText =
          "This component is using old code to compute frames." & Environment.NewLine &
          "Click here to update it so that surface direction reversal is taken into account."
      End If
    End Sub
    Private Sub CorrectFrameClicked(sender As Object, e As EventArgs)
      ' The undo record is taken before the flag changes, so undo restores the earlier state.
      ' ExpireSolution(True) then recomputes, and the next BeforeSolveInstance clears the message.
      RecordUndoEvent("Correct Frame")
      CorrectFrame = True
      ExpireSolution(True)
    End Sub

    Private _CorrectFrame As Boolean
    Public Property CorrectFrame As Boolean
      Get
        Return _CorrectFrame
      End Get
      Set
        _CorrectFrame = Value
      End Set
    End Property

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      ' The key is written only when the flag is True, so a False flag is saved as an absent key,
      ' which Read turns back into False.
      If CorrectFrame Then writer.SetBoolean("CorrectFrame", True)
      Return MyBase.Write(writer)
    End Function
    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' Defaulting to False before reading overrides the constructor's True, so any data without
      ' the key keeps the frame-flipping behaviour.
      CorrectFrame = False
      If reader.ItemExists("CorrectFrame") Then CorrectFrame = reader.GetBoolean("CorrectFrame")
      Return MyBase.Read(reader)
    End Function
#End Region
  End Class
End Namespace
