' Defines three pipe components and the upgrader between the two variable-radius ones.
' Component_PipeSurface_OBSOLETE and Component_PipeSurfaceEx_OBSOLETE have no Fit Rail input and
' are hidden. Each first calls Brep.CreatePipe without refitting the rail and, if that returns
' Nothing, retries with refitting and adds a remark. Component_PipeSurfaceEx exposes Fit Rail as a
' fifth input and calls CreatePipe once with it. Both variable components rescale the supplied
' curve parameters into the 0 to 1 range before building. VariablePipeUpgrader moves wires by
' index, so the first four inputs of both variable components must keep the same order.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_PipeSurface_OBSOLETE
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_PipeSurface_OBSOLETE class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Pipe", "Pipe",
          "Create a pipe surface around a rail curve.",
          "Surface", "Freeform")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
      ' The default radius of 1.0 applies whenever the Radius input is left unconnected.
      pManager.AddNumberParameter("Radius", "R", "Pipe radius", GH_ParamAccess.item, 1.0R)
      pManager.AddIntegerParameter("Caps", "E", "Specifies the type of caps (0=None, 1=Flat, 2=Round)", GH_ParamAccess.item, 0)

      Dim p As Grasshopper.Kernel.Parameters.Param_Integer
      p = TryCast(pManager(2), Grasshopper.Kernel.Parameters.Param_Integer)
      If p IsNot Nothing Then
        p.AddNamedValue("None", 0)
        p.AddNamedValue("Flat", 1)
        p.AddNamedValue("Round", 2)
      End If
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Pipe", "P", "Resulting Pipe", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim crv As Curve = Nothing
      Dim radius As Double = 0
      Dim cap As Integer = 0

      ' The nested reads mean any missing input ends the solution silently, with no output and no
      ' message.
      If DA.GetData(0, crv) Then
        If DA.GetData(1, radius) Then
          If DA.GetData(2, cap) Then

            ' An out-of-range cap only raises a warning and continues with cap 0. For example, cap
            ' = -1 gives an uncapped pipe.
            If cap < 0 OrElse cap > 2 Then
              AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Invalid cap type. Only 0, 1 and 2 are allowed")
              cap = 0
            End If

            ' A closed rail has no open ends, so caps are always turned off for it.
            If crv.IsClosed Then
              cap = 0
            End If

            ' A non-positive radius warns and returns before any geometry call, leaving the output
            ' empty.
            If radius <= 0.0 Then
              AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Invalid radius value")
              Return
            End If

            Dim tol = GH_Component.DocumentTolerance()
            Dim angleTol = GH_Component.DocumentAngleTolerance()

            ' The first attempt passes False for the fit argument, so the rail is used as given.
            Dim breps() As Brep = Brep.CreatePipe(crv, radius, True, CType(cap, PipeCapMode), False, tol, angleTol)
            If breps IsNot Nothing Then
              DA.SetDataList(0, breps)
            Else
              ' The retry passes True, which refits the rail. The remark tells the user the result
              ' came from the refitted rail rather than the original one.
              breps = Brep.CreatePipe(crv, radius, True, CType(cap, PipeCapMode), True, tol, angleTol)
              If breps IsNot Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "Pipe could not be created without refitting the rail curve")
                DA.SetDataList(0, breps)
              Else
                ' This branch is reached only after both the unrefitted and the refitted attempts
                ' return Nothing.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe could not be created")
              End If
            End If

          End If
        End If
      End If
    End Sub
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' hidden keeps this component off the ribbon, while its ComponentGuid stays registered so
        ' that documents containing it can still load.
        Return GH_Exposure.hidden Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Equal to PipeUpgrader.UpgradeFrom, which is how existing instances of this component get
        ' replaced.
        Return New Guid("{C277F778-6FDF-4890-8F78-347EFB23C406}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Pipe_24x24
      End Get
    End Property

  End Class

  Public Class VariablePipeUpgrader
    Implements IGH_UpgradeObject

    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
      Get
        Return New Date(2025, 9, 16, 12, 30, 0)
      End Get
    End Property

    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
      Get
        ' Equal to Component_PipeSurfaceEx_OBSOLETE.ComponentGuid, the component this upgrader
        ' replaces.
        Return New Guid("{888F9C3C-F1E1-4344-94B0-5EE6A45AEE11}")
      End Get
    End Property
    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
      Get
        ' Equal to Component_PipeSurfaceEx.ComponentGuid, the component that replaces it.
        Return New Guid("{3E6BB383-D3DC-4BD2-B44D-D47B5A5D3E45}")
      End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the target is not a component or when the swap fails. Otherwise it
    ''' returns the swapped component with curve, parameter, radius and cap wires and the output
    ''' recipients reattached.
    ''' </summary>
    Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
      Dim source = TryCast(target, IGH_Component)

      If source Is Nothing Then
        Return Nothing
      End If

      ' The four input lists follow the old component's order: curve, parameters, radii, caps.
      ' They are copied into new lists before the swap so the old connections are held
      ' independently of the old object.
      Dim curveSources As New List(Of IGH_Param)(source.Params.Input(0).Sources)
      Dim parameterSources As New List(Of IGH_Param)(source.Params.Input(1).Sources)
      Dim radiusSources As New List(Of IGH_Param)(source.Params.Input(2).Sources)
      Dim capSources As New List(Of IGH_Param)(source.Params.Input(3).Sources)
      Dim pipeRecipients = New List(Of IGH_Param)(source.Params.Output(0).Recipients)

      ' The new component has a fifth input, Fit Rail. It receives no sources here and starts at
      ' its default of False.
      Dim upgraded = GH_UpgradeUtil.SwapComponents(source, UpgradeTo, False)

      If upgraded Is Nothing Then
        Return Nothing
      End If

      GH_UpgradeUtil.MigrateSources(curveSources, upgraded.Params.Input(0))
      GH_UpgradeUtil.MigrateSources(parameterSources, upgraded.Params.Input(1))
      GH_UpgradeUtil.MigrateSources(radiusSources, upgraded.Params.Input(2))
      GH_UpgradeUtil.MigrateSources(capSources, upgraded.Params.Input(3))
      ' Downstream recipients of the old Pipe output are attached to output 0 of the new
      ' component.
      GH_UpgradeUtil.MigrateRecipients(pipeRecipients, upgraded.Params.Output(0))

      Return upgraded
    End Function
  End Class

  Public Class Component_PipeSurfaceEx
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_PipeSurfaceEx class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Pipe Variable", "VPipe",
          "Create a pipe surface with variable radii around a rail curve.",
          "Surface", "Freeform")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
      ' t and R are paired by index. Each parameter marks a position on the rail where the radius
      ' at the same index applies.
      pManager.AddNumberParameter("Parameters", "t", "Curve parameters for radii", GH_ParamAccess.list)
      pManager.AddNumberParameter("Radii", "R", "A list of radii for every defined parameter", GH_ParamAccess.list)
      pManager.AddIntegerParameter("Caps", "E", "Specifies the type of caps (0=None, 1=Flat, 2=Round)", GH_ParamAccess.item, 0)
      ' Fit Rail is passed straight into CreatePipe. Unlike the hidden components, there is no
      ' automatic second attempt.
      pManager.AddBooleanParameter("Fit Rail", "Fr", "If the rail curve is a polycurve of lines and arcs, the curve is fit and a single surface is created; otherwise the result is a Brep with joined surfaces created from the polycurve segments.", GH_ParamAccess.item, False)

      Dim p As Grasshopper.Kernel.Parameters.Param_Integer
      ' Caps is input 3 here because Parameters and Radii come before it. Changing the
      ' registration order means changing this index too.
      p = TryCast(pManager(3), Grasshopper.Kernel.Parameters.Param_Integer)
      If p IsNot Nothing Then
        p.AddNamedValue("None", 0)
        p.AddNamedValue("Flat", 1)
        p.AddNamedValue("Round", 2)
      End If
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Pipe", "P", "Resulting Pipe", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim crv As Curve = Nothing
      Dim t As New List(Of Double)
      Dim r As New List(Of Double)
      Dim cap As Integer = 0
      Dim fitRail As Boolean = False

      ' All five reads must succeed. A failed read ends the solution silently.
      If DA.GetData(0, crv) Then
        If DA.GetDataList(1, t) Then
          If DA.GetDataList(2, r) Then
            If DA.GetData(3, cap) Then
              If DA.GetData(4, fitRail) Then

                ' An out-of-range cap warns and falls back to 0. A closed rail then forces 0
                ' regardless of the input.
                If cap < 0 OrElse cap > 2 Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Invalid cap type. Only 0, 1 and 2 are allowed")
                  cap = 0
                End If

                If crv.IsClosed Then
                  cap = 0
                End If

                ' An empty parameter list produces no output and no message, and the radii are
                ' never checked in that case.
                If t.Count <> 0 Then
                  ' Counts must match exactly. For example, three parameters with two radii give a
                  ' warning and no output.
                  If t.Count <> r.Count Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "You must supply equal amounts of parameters and radii")
                    Return
                  End If

                  ' Each parameter is rewritten in place as a fraction of the rail domain. For
                  ' example, on a domain of 2 to 6, t = 4 becomes 0.5, so CreatePipe receives
                  ' normalized values rather than the raw inputs.
                  Dim dom = crv.Domain
                  Dim i As Integer
                  For i = 0 To t.Count - 1
                    t(i) = dom.NormalizedParameterAt(t(i))
                  Next
                  Dim tol = GH_Component.DocumentTolerance()
                  Dim angleTol = GH_Component.DocumentAngleTolerance()
                  ' The rail itself is passed unchanged; only the parameter list was normalized.
                  Dim breps() As Brep = Brep.CreatePipe(crv, t, r, True, CType(cap, PipeCapMode), fitRail, tol, angleTol)
                  If breps IsNot Nothing Then
                    DA.SetDataList(0, breps)
                  Else
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe could not be created")
                  End If

                End If
              End If
            End If
          End If
        End If
      End If
    End Sub


    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' quinary puts it in the fifth panel section, with the obscure flag set alongside it.
        Return GH_Exposure.quinary Or GH_Exposure.obscure
      End Get
    End Property


    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Must stay equal to VariablePipeUpgrader.UpgradeTo.
        Return New Guid("{3E6BB383-D3DC-4BD2-B44D-D47B5A5D3E45}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PipeVariable_24x24
      End Get
    End Property

  End Class
  Public Class Component_PipeSurfaceEx_OBSOLETE
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_PipeSurfaceEx_OBSOLETE class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Pipe Variable", "VPipe",
          "Create a pipe surface with variable radii around a rail curve.",
          "Surface", "Freeform")
    End Sub

    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
      pManager.AddNumberParameter("Parameters", "t", "Curve parameters for radii", GH_ParamAccess.list)
      pManager.AddNumberParameter("Radii", "R", "A list of radii for every defined parameter", GH_ParamAccess.list)
      pManager.AddIntegerParameter("Caps", "E", "Specifies the type of caps (0=None, 1=Flat, 2=Round)", GH_ParamAccess.item, 0)

      Dim p As Grasshopper.Kernel.Parameters.Param_Integer
      ' Index 3 is Caps, matching the order registered above.
      p = TryCast(pManager(3), Grasshopper.Kernel.Parameters.Param_Integer)
      If p IsNot Nothing Then
        p.AddNamedValue("None", 0)
        p.AddNamedValue("Flat", 1)
        p.AddNamedValue("Round", 2)
      End If
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Pipe", "P", "Resulting Pipe", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>

    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim crv As Curve = Nothing
      Dim t As New List(Of Double)
      Dim r As New List(Of Double)
      Dim cap As Integer = 0

      If DA.GetData(0, crv) Then
        If DA.GetDataList(1, t) Then
          If DA.GetDataList(2, r) Then
            If DA.GetData(3, cap) Then

              If cap < 0 OrElse cap > 2 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Invalid cap type. Only 0, 1 and 2 are allowed")
                cap = 0
              End If

              If crv.IsClosed Then
                cap = 0
              End If

              ' The same parameter and radius rules apply here as in Component_PipeSurfaceEx: an
              ' empty t list does nothing, and mismatched counts warn and return.
              If t.Count <> 0 Then
                If t.Count <> r.Count Then
                  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "You must supply equal amounts of parameters and radii")
                  Return
                End If

                Dim dom = crv.Domain
                Dim i As Integer
                For i = 0 To t.Count - 1
                  t(i) = dom.NormalizedParameterAt(t(i))
                Next
                Dim tol = GH_Component.DocumentTolerance()
                Dim angleTol = GH_Component.DocumentAngleTolerance()
                ' The first attempt does not refit the rail.
                Dim breps() As Brep = Brep.CreatePipe(crv, t, r, True, CType(cap, PipeCapMode), False, tol, angleTol)
                If breps IsNot Nothing Then
                  DA.SetDataList(0, breps)
                Else
                  ' The fallback refits the rail and adds a remark when it succeeds.
                  breps = Brep.CreatePipe(crv, t, r, True, CType(cap, PipeCapMode), True, tol, angleTol)
                  If breps IsNot Nothing Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "Pipe could not be created without refitting the rail curve")
                    DA.SetDataList(0, breps)
                  Else
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe could not be created")
                  End If
                End If

              End If
            End If
          End If
        End If
      End If
    End Sub


    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        ' Hidden from the ribbon. Existing instances are replaced through VariablePipeUpgrader.
        Return GH_Exposure.hidden Or GH_Exposure.obscure
      End Get
    End Property


    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Equal to VariablePipeUpgrader.UpgradeFrom.
        Return New Guid("{888F9C3C-F1E1-4344-94B0-5EE6A45AEE11}")
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.PipeVariable_24x24
      End Get
    End Property

  End Class
End Namespace
