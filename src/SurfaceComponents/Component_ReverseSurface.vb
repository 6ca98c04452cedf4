' Grasshopper component that outputs a copy of a surface with its u and/or v parameter direction
' reversed and/or its normal flipped. In the viewport it draws red, green and blue arrows for the
' u, v and normal directions at up to nine uv sample points of each output surface. The showArrows
' flag is saved and loaded with the document through Write and Read. A context menu item toggles
' it and re-solves the component so the preview updates.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Display
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq

Namespace SurfaceComponents

    Public Class Component_ReverseSurface
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Reverse Surface", "Reverse Srf", "Reverse directions of surface parameterization (U, V, and W)", "Surface", "Util")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Surface to reverse", GH_ParamAccess.item)
            ' All three direction toggles default to False, so an unconnected component passes the
            ' surface through unchanged.
            pManager.AddBooleanParameter("U", "U", "Reverse the {u} direction of the surface parameterization.", GH_ParamAccess.item, False)
            pManager.AddBooleanParameter("V", "V", "Reverse the {v} direction of the surface parameterization.", GH_ParamAccess.item, False)
            pManager.AddBooleanParameter("W", "W", "Reverse the {w} direction (also known as the normal) of the surface parameterization.", GH_ParamAccess.item, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Reversed surface", GH_ParamAccess.item)
        End Sub

        ''' <summary>
        ''' Preview switch for the direction arrows. It defaults to on, and stays on for files saved
        ''' without the stored key.
        ''' </summary>
        Private showArrows As Boolean = True
        Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetBoolean("ShowArrows", showArrows)
            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' TryGetBoolean can fail when the key is absent, so the flag is reset to True
            ' explicitly.
            If Not reader.TryGetBoolean("ShowArrows", showArrows) Then
                showArrows = True
            End If
            Return MyBase.Read(reader)
        End Function

        Public Overrides Sub DrawViewportMeshes(args As IGH_PreviewArgs)
            MyBase.DrawViewportMeshes(args)
        End Sub

        Public Overrides Sub DrawViewportWires(args As IGH_PreviewArgs)
            MyBase.DrawViewportWires(args)

            ' Arrows are drawn from the computed output, so they show the directions after any
            ' reversal.
            If showArrows AndAlso Params.Output(0).VolatileDataCount > 0 Then
                Dim allData As IGH_StructureEnumerator = Params.Output(0).VolatileData.AllData(True)
                For Each goo As GH_Surface In allData
                    If goo Is Nothing Then Continue For

                    ' The outer trim loop's 2D curve lives in parameter space, so its box gives X
                    ' = u and Y = v bounds covering the trimmed region.
                    Dim bbox As BoundingBox = goo.Face.OuterLoop.To2dCurve.GetBoundingBox(True)
                    If Not bbox.IsValid Then Continue For

                    'sample uv for arrows
                    For i = 0 To 8
                        Dim uv0 As Point3d = BBoxCorner(bbox, i)
                        ' Sample points that fall in a trimmed-away area are skipped, so a trimmed
                        ' face can show fewer than nine arrow sets.
                        If goo.Face.IsPointOnFace(uv0.X, uv0.Y) = PointFaceRelation.Exterior Then Continue For

                        Dim pt As Point3d, d As Vector3d() = Nothing
                        ' Evaluating with one derivative level fills d with the u and v partial
                        ' derivatives, which give the arrow directions.
                        If Not goo.Face.Evaluate(uv0.X, uv0.Y, 1, pt, d) Then Continue For

                        Dim vectU As Vector3d = d(0)
                        Dim vectV As Vector3d = d(1)
                        Dim vectW As Vector3d = goo.Face.NormalAt(uv0.X, uv0.Y)

                        'standardize arrow sizes
                        vectU.Unitize()
                        vectV.Unitize()
                        vectW.Unitize()

                        args.Display.DrawDirectionArrow(pt, vectU, Color.FromArgb(255, 0, 0))
                        args.Display.DrawDirectionArrow(pt, vectV, Color.FromArgb(0, 255, 0))
                        args.Display.DrawDirectionArrow(pt, vectW, Color.FromArgb(0, 0, 255))

                    Next

                Next
            End If
        End Sub

        ''' <summary>
        ''' Maps a sample index to a point of the flat uv box. Indices 1 to 4 are the corners, 5 to
        ''' 8 are the edge midpoints, and 0 or any other value is the centre. The loop over 0 to 8
        ''' therefore visits nine distinct points.
        ''' </summary>
        Private Shared Function BBoxCorner(ByVal bbox As BoundingBox, ByVal index As Integer) As Point3d

            Select Case index
                Case 1
                    Return bbox.PointAt(0, 0, 0)
                Case 2
                    Return bbox.PointAt(1, 0, 0)
                Case 3
                    Return bbox.PointAt(1, 1, 0)
                Case 4
                    Return bbox.PointAt(0, 1, 0)
                Case 5
                    Return bbox.PointAt(0.5, 0, 0)
                Case 6
                    Return bbox.PointAt(1, 0.5, 0)
                Case 7
                    Return bbox.PointAt(0.5, 1, 0)
                Case 8
                    Return bbox.PointAt(0, 0.5, 0)
                Case Else
                    Return bbox.Center
            End Select

        End Function

        Public Overrides Sub AppendAdditionalMenuItems(ByVal menu As ToolStripDropDown)
            MyBase.AppendAdditionalMenuItems(menu)
            ' The menu item shows a check mark while showArrows is True.
            GH_DocumentObject.Menu_AppendItem(menu, "Show Arrows", AddressOf ShowArrowsClicked, True, showArrows)
        End Sub

        Private Sub ShowArrowsClicked(sender As Object, e As EventArgs)
            showArrows = Not showArrows
            ' Re-solving refreshes the viewport so the arrows appear or disappear right away.
            ExpireSolution(True)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim SurfaceGoo As GH_Surface = Nothing
            Dim reverseU As Boolean = False
            Dim reverseV As Boolean = False
            Dim flip As Boolean = False

            ' All four inputs must be read. The booleans have defaults, so in practice only a
            ' missing surface stops the output.
            If DA.GetData(0, SurfaceGoo) AndAlso DA.GetData(1, reverseU) AndAlso
                DA.GetData(2, reverseV) AndAlso DA.GetData(3, flip) Then

                ' A copy is made when any change is requested or when the surface is referenced
                ' geometry, so a referenced input still comes out detached. Otherwise the input is
                ' passed through as is.
                If SurfaceGoo.IsReferencedGeometry OrElse reverseU OrElse reverseV OrElse flip Then
                    SurfaceGoo = SurfaceGoo.DuplicateSurface()
                    SurfaceGoo.ReferenceID = Guid.Empty
                    ' Both reversals act on the copy's face in place, before the normal flip is
                    ' applied to the whole Brep.
                    If reverseU Then SurfaceGoo.Face.Reverse(0, True)
                    If reverseV Then SurfaceGoo.Face.Reverse(1, True)
                    If flip Then SurfaceGoo.Value.Flip()
                End If
                DA.SetData(0, SurfaceGoo)
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{847cf05e-e195-4bc7-b472-e05459b9792b}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.ReverseSurface_24x24
            End Get
        End Property
    End Class

End Namespace
