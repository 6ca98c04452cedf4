' Turns ten inputs into a Rhino MeshingParameters object and outputs it wrapped as a Grasshopper
' value, the kind of value the Mesh Brep component reads as its Settings input. Every input has a
' default, so all reads normally succeed. Values are copied field by field with two conversions:
' the stitch flag is inverted and the angle is turned from degrees to radians.
Imports System
 
Imports Grasshopper.Kernel
Imports Rhino.Geometry
 
Namespace MeshComponents
    Public Class Component_MeshSettingsCustom
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Settings (Custom)", "Custom Mesh Settings", "Represents custom mesh settings.", "Mesh", "Util")
        End Sub

#Region "Component Interface"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBooleanParameter("Stitch Seams", "Stitch", "Edges of adjacent faces are matched up if True.", GH_ParamAccess.item, True)
            pManager.AddBooleanParameter("Simple Planes", "Planes", "Planar faces are meshed with a minimum amount of triangles.", GH_ParamAccess.item, False)
            pManager.AddBooleanParameter("Refine", "Refine", "Refine the initial grid if it exceeds tolerance accuracy.", GH_ParamAccess.item, True)
            pManager.AddIntegerParameter("Min Count", "Min", "Minimum number of quads in the initial grid per face.", GH_ParamAccess.item, 16)
            pManager.AddIntegerParameter("Max Count", "Max", "Maximum number of quads in the initial grid per face.", GH_ParamAccess.item, 400)
            pManager.AddNumberParameter("Aspect Ratio", "Aspect", "Maximum aspect ratio of quads in the initial grid.", GH_ParamAccess.item, 20.0)
            pManager.AddNumberParameter("Max Distance", "Max Dist", "Maximum allowed distance between center of edges and underlying surface.", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Max Angle", "Max Angle", "Maximum allowed angle (in degrees) between the normals of two adjacent quads.", GH_ParamAccess.item, 20.0)
            pManager.AddNumberParameter("Min Edge", "Min Edge", "Minimum allowed edge length.", GH_ParamAccess.item, 0.0)
            pManager.AddNumberParameter("Max Edge", "Max Edge", "Maximum allowed edge length.", GH_ParamAccess.item, 0.0)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            ' Unlike the Settings input of the Mesh Brep component, this output gets no persistent
            ' default; its value comes only from SolveInstance.
            Dim DefaultMeshSettings As New Grasshopper.Kernel.Parameters.Param_MeshParameters
            pManager.AddParameter(DefaultMeshSettings, "Settings", "S", "Smooth mesh settings", GH_ParamAccess.item)
        End Sub

        ''' <summary>
        ''' A failed GetData stops the solve before any settings object is built, leaving the output
        ''' empty.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim stitch As Boolean, planes As Boolean, refine As Boolean
            Dim min As Integer, max As Integer
            Dim aspect As Double, tolerance As Double, angle As Double, emin As Double, emax As Double
            If Not DA.GetData(0, stitch) Then Return
            If Not DA.GetData(1, planes) Then Return
            If Not DA.GetData(2, refine) Then Return
            If Not DA.GetData(3, min) Then Return
            If Not DA.GetData(4, max) Then Return
            If Not DA.GetData(5, aspect) Then Return
            If Not DA.GetData(6, tolerance) Then Return
            If Not DA.GetData(7, angle) Then Return
            If Not DA.GetData(8, emin) Then Return
            If Not DA.GetData(9, emax) Then Return

            Dim p As New Rhino.Geometry.MeshingParameters()
            ' The input says whether seams are stitched, while the setting says whether they stay
            ' jagged, so True becomes False.
            p.JaggedSeams = Not stitch
            p.RefineGrid = refine
            p.SimplePlanes = planes

            p.GridAspectRatio = aspect
            p.MaximumEdgeLength = emax
            p.MinimumEdgeLength = emin
            ' Degrees to radians: the default 20 gives π·20/180 ≈ 0.349.
            p.GridAngle = (Math.PI * (angle / 180.0))
            ' Both other tolerance settings are zeroed, so the Max Distance input is the only
            ' tolerance value passed on.
            p.MinimumTolerance = 0
            p.RelativeTolerance = 0
            p.Tolerance = tolerance
            ' Counts, aspect ratio and edge lengths are passed on exactly as entered, with no
            ' range checks here.
            p.GridMaxCount = max
            p.GridMinCount = min

            DA.SetData(0, New Grasshopper.Kernel.Types.GH_MeshingParameters(p))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4A0180E5-D8F9-46e7-BD34-CED804601462}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.MeshSettingsCustom_24x24
            End Get
        End Property

#End Region

    End Class

End Namespace
