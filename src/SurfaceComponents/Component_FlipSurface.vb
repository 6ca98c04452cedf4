' Grasshopper component that reverses a surface's normal, either always or only when needed to
' agree with a guide surface. SolveInstance reads the surface and, if given, the guide. With no
' guide it flips a copy and reports True. With a guide, DetermineFlipTarget samples the target on
' a grid, finds the sample closest to the guide, and compares the two normals there. A flipped
' result is always a fresh duplicate with a cleared reference ID; an unflipped result is the input
' passed through unchanged.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports System.Linq

Namespace SurfaceComponents

    Public Class Component_FlipSurface
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Flip", "Flip", "Flip the normals of a surface based on local or remote geometry", "Surface", "Util")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Surface to flip", GH_ParamAccess.item)
            pManager.AddSurfaceParameter("Guide", "G", "Optional guide surface to match", GH_ParamAccess.item)
            pManager.Param(1).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Flipped surface", GH_ParamAccess.item)
            pManager.AddBooleanParameter("Result", "R", "Result: True if surface was flipped", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim SurfaceGoo As GH_Surface = Nothing
            Dim GuideSurfaceGoo As GH_Surface = Nothing
            If Not DA.GetData(0, SurfaceGoo) Then
                Return
            End If
            DA.GetData(1, GuideSurfaceGoo)
            If GuideSurfaceGoo Is Nothing Then
                ' Flipping a duplicate keeps the upstream data unchanged, and clearing ReferenceID
                ' stops the output from pointing at a referenced Rhino object it no longer
                ' matches.
                SurfaceGoo = SurfaceGoo.DuplicateSurface()
                SurfaceGoo.Value.Flip()
                SurfaceGoo.ReferenceID = Guid.Empty
                DA.SetData(0, SurfaceGoo)

                DA.SetData(1, True)
            Else
                If DetermineFlipTarget(SurfaceGoo.Face, GuideSurfaceGoo.Face) Then
                    SurfaceGoo = SurfaceGoo.DuplicateSurface()
                    SurfaceGoo.Value.Flip()
                    SurfaceGoo.ReferenceID = Guid.Empty
                    DA.SetData(0, SurfaceGoo)

                    DA.SetData(1, True)
                Else
                    ' No flip is needed, so the original goo is passed through without copying and
                    ' R reports False.
                    DA.SetData(0, SurfaceGoo)
                    DA.SetData(1, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Samples the target face three times per span in each direction. For example, u domain
        ''' [0,2] with 2 spans gives stepU = 2/6, so about seven u values from 0 to 2. Each sample
        ''' is projected onto the guide, and the pair with the smallest gap is kept for the normal
        ''' comparison.
        ''' </summary>
        Protected Function DetermineFlipTarget(ByVal target As BrepFace, ByVal guide As BrepFace) As Boolean
            Dim domU As Interval = target.Domain(0)
            Dim domV As Interval = target.Domain(1)
            Dim countU As Integer = target.SpanCount(0)
            Dim countV As Integer = target.SpanCount(1)
            Dim stepU As Double = domU.Length / (3 * countU)
            Dim stepV As Double = domV.Length / (3 * countV)
            ' d1 holds the smallest distance found so far. u2 stays NaN until at least one sample
            ' projects onto the guide.
            Dim d1 As Double = Double.MaxValue
            Dim u1 As Double = Double.NaN
            Dim v1 As Double = Double.NaN
            Dim u2 As Double = Double.NaN
            Dim v2 As Double = Double.NaN
            Dim i As Double = domU.Min
            Do While If(stepU >= 0, i <= domU.Max, i >= domU.Max)
                Dim j As Double = domV.Min
                Do While If(stepV >= 0, j <= domV.Max, j >= domV.Max)
                    Dim pt_on_target As Point3d = target.PointAt(i, j)
                    Dim pt_on_guide As Point3d = Point3d.Unset
                    Dim uu As Double = Rhino.RhinoMath.UnsetValue
                    Dim vv As Double = Rhino.RhinoMath.UnsetValue
                    ' Samples the guide cannot project onto are skipped and never become the best
                    ' pair.
                    If guide.ClosestPoint(pt_on_target, uu, vv) Then
                        pt_on_guide = guide.PointAt(uu, vv)
                        Dim d As Double = pt_on_target.DistanceTo(pt_on_guide)
                        If d < d1 Then
                            d1 = d
                            u1 = i
                            v1 = j
                            u2 = uu
                            v2 = vv
                        End If
                    End If
                    j += stepV
                Loop
                i += stepU
            Loop

            ' If no sample reached the guide, the answer is "do not flip".
            If Double.IsNaN(u2) Then
                Return False
            End If

            ' IsParallelTo with a 90 degree tolerance returns -1 when the normals point more than
            ' 90 degrees apart, so the target is flipped only when it faces away from the guide at
            ' the closest pair.
            Return target.NormalAt(u1, v1).IsParallelTo(guide.NormalAt(u2, v2), 0.5 * Math.PI) = -1
        End Function

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C3D1F2B8-8596-4e8d-8861-C28BA8FFB4F4}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.BrepFlipNormals_24x24
            End Get
        End Property
    End Class

End Namespace
