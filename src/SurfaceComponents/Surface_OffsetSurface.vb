' Two Grasshopper components that offset a surface by a distance along its visible normal.
' Component_OffsetSurface uses the face's exact offset. Component_OffsetSurfaceLoose instead moves
' each NURBS control point along the normal taken at its Greville point. Both pass the input
' through for a zero distance, negate the direction for reversed faces, and reapply the original
' trims when the input is trimmed and Retrim is on. Text typed when placing either component goes
' to the distance input.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Input

Namespace SurfaceComponents

    Public Class Component_OffsetSurface
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            ' Init code, such as a number typed on the canvas, is assigned to input 1, the
            ' distance.
            AssignInitCodeToInputParameter(1, code)
        End Sub

        Public Sub New()
            MyBase.New("Offset Surface", "Offset", "Offset a surface by a fixed amount.", "Surface", "Util")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
            pManager.AddNumberParameter("Distance", "D", "Offset distance", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("Retrim", "T", "Retrim offset", GH_ParamAccess.item, True)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Offset result", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim SurfaceGoo As GH_Surface = Nothing
            Dim distance As Double = Double.NaN
            Dim trim As Boolean = True

            Dim inputsRead = (DA.GetData(0, SurfaceGoo) AndAlso DA.GetData(1, distance) AndAlso DA.GetData(2, trim))

            ' IsValidDouble rejects NaN, infinite and unset distances, so nothing is output for
            ' them.
            If inputsRead AndAlso RhinoMath.IsValidDouble(distance) Then

                'adjust for zero:
                If distance = 0 Then
                    DA.SetData(0, SurfaceGoo)
                    Return
                End If

                'adjust offset for orientation:
                If SurfaceGoo.Face.OrientationIsReversed Then distance = -distance
                Dim offset As Surface = SurfaceGoo.Face.Offset(distance, DocumentTolerance())
                If offset Is Nothing Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Offset failed")
                    Return
                End If

                'trim & set output
                Dim out_surface As Brep = Nothing
                ' The And here does not short-circuit, and Not applies only to IsSurface.
                ' Retrimming therefore happens only when the input is a trimmed face and T is
                ' True; it copies the original face's trims onto the offset surface.
                If Not SurfaceGoo.Value.IsSurface And trim Then
                    out_surface = Brep.CreateTrimmedSurface(SurfaceGoo.Face, offset, DocumentTolerance())
                Else
                    ' An untrimmed input, or Retrim set to False, returns the whole offset surface
                    ' untrimmed.
                    out_surface = offset.ToBrep
                End If
                DA.SetData(0, out_surface)
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{B25C5762-F90E-4839-9FC5-74B74AB42B1E}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.SurfaceOffset_24x24
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Offsets by displacing control points, not by exact offsetting. The result keeps the input's
    ''' NURBS structure, but its distance from the original is only approximately D.
    ''' </summary>
    Public Class Component_OffsetSurfaceLoose
        Inherits GH_Component
        Implements IGH_InitCodeAware

        Public Sub SetInitCode(code As String) Implements IGH_InitCodeAware.SetInitCode
            AssignInitCodeToInputParameter(1, code)
        End Sub


        Public Sub New()
            MyBase.New("Offset Surface Loose", "Offset (L)", "Offset a surface by moving the control points.", "Surface", "Util")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
            pManager.AddNumberParameter("Distance", "D", "Offset distance", GH_ParamAccess.item, 0)
            pManager.AddBooleanParameter("Retrim", "T", "Retrim offset", GH_ParamAccess.item, True)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Offset result", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim SurfaceGoo As GH_Surface = Nothing
            Dim distance As Double = Double.NaN
            Dim trim As Boolean = True

            Dim inputsRead = DA.GetData(0, SurfaceGoo) AndAlso DA.GetData(1, distance) AndAlso DA.GetData(2, trim)
            If inputsRead AndAlso RhinoMath.IsValidDouble(distance) Then

                'adjust for zero:
                If distance = 0 Then
                    DA.SetData(0, SurfaceGoo)
                    Return
                End If

                ' ns is a read-only copy used for positions and normals. s_offset is a second copy
                ' that receives the moved points, so every normal is sampled on the unmodified
                ' surface.
                Dim ns As NurbsSurface = SurfaceGoo.Value.Faces(0).ToNurbsSurface
                If ns Is Nothing Then
                    Return
                End If

                'get orientation
                Dim s As Integer = If(SurfaceGoo.Face.OrientationIsReversed, -1, 1)

                Dim s_offset As NurbsSurface = SurfaceGoo.Value.Faces(0).ToNurbsSurface
                If s_offset Is Nothing Then
                    Return
                End If
                For i As Integer = 0 To ns.Points.CountU - 1
                    For j As Integer = 0 To ns.Points.CountV() - 1
                        Dim cp As ControlPoint = ns.Points.GetControlPoint(i, j)
                        ' The Greville point is the parameter location tied to control point (i,
                        ' j), so the normal there sets that point's direction of travel.
                        Dim greville_crd As Point2d = ns.Points.GetGrevillePoint(i, j)

                        ' Points with an invalid Greville location or an invalid normal keep their
                        ' original position in s_offset.
                        If greville_crd.IsValid Then
                            Dim normal As Vector3d = ns.NormalAt(greville_crd.X, greville_crd.Y) * s
                            If normal.IsValid Then
                                ' For example, with D = 1 and s = -1, the point moves one unit
                                ' times the normal, against the underlying surface normal.
                                cp.Location += (normal * distance)
                                s_offset.Points.SetControlPoint(i, j, cp)
                            End If
                        End If
                    Next
                Next

                'trim & set output
                Dim out_brep As Brep = Nothing
                ' The same retrim rule as the exact component applies: only trimmed input with T
                ' True is retrimmed to the original face's trims.
                If Not SurfaceGoo.Value.IsSurface And trim Then
                    out_brep = Brep.CreateTrimmedSurface(SurfaceGoo.Face, s_offset, DocumentTolerance())
                Else
                    out_brep = s_offset.ToBrep
                End If
                DA.SetData(0, out_brep)
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{E7E43403-F913-4d83-8AFF-5B1C7A7F9FBC}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.SurfaceOffsetLoose_24x24
            End Get
        End Property
    End Class

End Namespace
