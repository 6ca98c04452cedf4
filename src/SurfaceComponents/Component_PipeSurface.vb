' Provides the single-radius pipe component and an upgrader that replaces components whose id
' matches Component_PipeSurface_OBSOLETE with Component_PipeSurface, carrying their wires across.
' SolveInstance reads curve, radius, cap mode and Fit Rail by input index. It clamps the cap mode,
' forces it to none on closed rails, rejects non-positive radii, and calls Brep.CreatePipe once
' with document tolerances. The upgrader moves wires by index, so inputs 0 to 2 (curve, radius,
' caps) and output 0 must mean the same thing on both components.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports GH_IO

Namespace SurfaceComponents
    ''' <summary>Upgrades the component to SDK version 8.1 and newer</summary>
    ''' <remarks>
    ''' Upgrade from the previous component that was not SDK-compliant.
    ''' </remarks>
    Public Class PipeUpgrader
        Implements IGH_UpgradeObject

        Public ReadOnly Property Version As DateTime Implements IGH_UpgradeObject.Version
            Get
                Return New DateTime(2025, 9, 16, 11, 30, 0)
            End Get
        End Property

        Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
            Get
                ' This guid belongs to the previous, non-SDK-compliant pipe component
                Return New Guid("{C277F778-6FDF-4890-8F78-347EFB23C406}")
            End Get
        End Property

        Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
            Get
                ' This guid belongs to the SDK-compliant Component_PipeSurface found below
                Return New Guid("{ADEADD58-4E28-46ED-853A-B590507D892E}")
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, leaving the target in place, when the target is not a component or when
        ''' the swap produces nothing. Otherwise it returns the new component with the old wiring
        ''' attached.
        ''' </summary>
        Public Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
            Dim original_object As IGH_Component = TryCast(target, IGH_Component)
            If original_object Is Nothing Then
                Return Nothing
            End If

            ' It is recommended to save a list of _all_ original sources and recipients
            Dim curveSources As New List(Of IGH_Param)(original_object.Params.Input(0).Sources)
            ' Indices 1 and 2 are radius and caps on both components. The new component's fourth
            ' input, Fit Rail, gets no sources and keeps its default of False.
            Dim radiusSources As New List(Of IGH_Param)(original_object.Params.Input(1).Sources)
            Dim capSources As New List(Of IGH_Param)(original_object.Params.Input(2).Sources)
            Dim targets As New List(Of IGH_Param)(original_object.Params.Output(0).Recipients)

            ' Swap out components and reselect them
            Dim new_id As Guid = Me.UpgradeTo
            ' The replacement type is looked up by UpgradeTo, which must equal
            ' Component_PipeSurface.ComponentGuid. The wire lists above were copied before this
            ' call so they still hold the old object's connections.
            Dim new_object As IGH_Component = GH_UpgradeUtil.SwapComponents(original_object, new_id, False)
            If new_object Is Nothing Then
                Return Nothing
            End If

            'Migrate input/output wiring to new object.
            GH_UpgradeUtil.MigrateSources(curveSources, new_object.Params.Input(0))
            GH_UpgradeUtil.MigrateSources(radiusSources, new_object.Params.Input(1))
            GH_UpgradeUtil.MigrateSources(capSources, new_object.Params.Input(2))
            ' Every downstream parameter that read the old Pipe output is reconnected to output 0
            ' of the new component.
            GH_UpgradeUtil.MigrateRecipients(targets, new_object.Params.Output(0))

            Return new_object

        End Function
    End Class

    Public Class Component_PipeSurface
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Pipe", "Pipe", "Create a pipe surface around a rail curve.", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
            pManager.AddNumberParameter("Radius", "R", "Pipe radius", GH_ParamAccess.item, 1.0)
            ' The integers 0, 1 and 2 are later cast directly to PipeCapMode, so these named
            ' values must stay in step with that enum's None, Flat and Round members.
            pManager.AddIntegerParameter("Caps", "E", "Specifies the type of caps (0=None, 1=Flat, 2=Round)", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("Fit Rail", "Fr", "If the rail curve is a polycurve of lines and arcs, the curve is fit and a single surface is created; otherwise the result is a Brep with joined surfaces created from the polycurve segments.", GH_ParamAccess.item, False)
            ' pManager(2) is the Caps parameter registered just above. The TryCast only attaches
            ' the named values when it really is an integer parameter.
            Dim param As Grasshopper.Kernel.Parameters.Param_Integer = TryCast(pManager(2), Grasshopper.Kernel.Parameters.Param_Integer)
            If (param IsNot Nothing) Then
                param.AddNamedValue("None", 0)
                param.AddNamedValue("Flat", 1)
                param.AddNamedValue("Round", 2)
            End If
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddBrepParameter("Pipe", "P", "Resulting Pipe", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim rail As Curve = Nothing
            Dim radius As Double = 0.0
            Dim caps As Integer = 0
            Dim bFitRail As Boolean = False
            ' All four reads must succeed. If any fails, the solution ends silently with no output
            ' and no message.
            If (DA.GetData(0, rail) AndAlso DA.GetData(1, radius) AndAlso DA.GetData(2, caps) AndAlso DA.GetData(3, bFitRail)) Then
                ' An out-of-range cap raises an error but does not stop the solution. For example,
                ' caps = 5 is reset to 0 and an uncapped pipe is still produced alongside the
                ' error.
                If (caps < 0 OrElse caps > 2) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid cap type. Only 0, 1 and 2 are allowed")
                    caps = 0
                End If
                ' A closed rail has no open ends to cap, so the cap mode is dropped to 0 whatever
                ' was supplied.
                If (rail.IsClosed) Then
                    caps = 0
                End If

                ' A zero or negative radius stops here, before CreatePipe, so no output is set.
                If (radius <= 0) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.[Error], "Invalid radius value")
                    Return
                End If

                Dim tolerance As Double = GH_Component.DocumentTolerance()
                Dim angleTolerance As Double = GH_Component.DocumentAngleTolerance()
                ' Fit Rail is passed straight through and there is no retry with the opposite
                ' setting. A Nothing result goes to the error branch below.
                Dim breps As Brep() = Brep.CreatePipe(rail, radius, True, CType(caps, PipeCapMode), bFitRail, tolerance, angleTolerance)
                If (breps IsNot Nothing) Then
                    DA.SetDataList(0, breps)
                Else
                    AddRuntimeMessage(GH_RuntimeMessageLevel.[Error], "Pipe could not be created")
                End If
            End If
        End Sub

        Public Overloads Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' quinary places the component in the fifth section of its ribbon panel.
                Return GH_Exposure.quinary
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Must stay equal to PipeUpgrader.UpgradeTo, or upgraded documents will not find
                ' this component.
                Return New Guid("{ADEADD58-4E28-46ED-853A-B590507D892E}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Pipe_24x24
            End Get
        End Property
    End Class

End Namespace
