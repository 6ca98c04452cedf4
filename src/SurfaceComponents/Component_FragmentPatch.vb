' Turns a polyline boundary into one brep made of flat pieces. SolveInstance reads the curve as a
' polyline, closes it if needed and removes collinear vertices. FragmentPatch then triangulates
' the loop, builds a corner-point brep for each mesh face, joins the pieces and merges coplanar
' faces. FragmentPatch is shared and signals failure only by returning Nothing, which
' SolveInstance turns into an error message.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry
Imports GH_IO

Namespace SurfaceComponents
    ''' <summary>
    ''' Create a fragmented patch surface
    ''' </summary>
    ''' <remarks>Initially based on an SDK example,
    ''' modified to reflect need for lower curvature component.
    ''' </remarks>
    Public Class Component_FragmentPatch
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Fragment Patch", "FPatch", "Create a fragmented patch from a polyline boundary", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            pManager.AddCurveParameter("Boundary", "B", "Fragment polyline boundary", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddBrepParameter("Patch", "P", "Fragmented patch", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim c As Curve = Nothing
            If Not DA.GetData(0, c) Then
                Return
            End If

            Dim b As Polyline = Nothing
            ' Only curves that are exactly polylines pass; any other curve gets an error, and no
            ' output is set.
            If Not c.TryGetPolyline(b) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Boundary must be a polyline")
                Return
            End If

            If Not b.IsClosed Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boundary should be closed")
                ' An open boundary is closed by appending its first point, so triangulation always
                ' receives a closed loop; the warning still tells the user the input was open.
                b.Add(b.First)
            End If

            ' Collinear vertices are removed so straight runs become single segments; three points
            ' on one line keep only the two ends.
            b.ReduceSegments(0.00000001)

            Dim result As Rhino.Geometry.Brep = FragmentPatch(b)
            ' Nothing is still passed to SetData below, so the output is emptied alongside the
            ' error.
            If result Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Fragment patch could not be created")
            End If

            DA.SetData(0, result)
        End Sub

        Public Shared Function FragmentPatch(B As Polyline) As Brep
            ' The face indices A to D refer to vertices of B, which is why B is indexed below;
            ' Nothing means the loop could not be triangulated.
            Dim meshFaces As MeshFace() = B.TriangulateClosedPolyline()
            If meshFaces Is Nothing Then Return Nothing

            Dim breps As New List(Of Brep)()
            For Each face As MeshFace In meshFaces
                Dim tmp_brep As Brep = Nothing
                If face.IsTriangle Then
                    ' The very small tolerance keeps each piece exactly on the polyline vertices;
                    ' a face whose brep cannot be built is skipped rather than aborting the patch.
                    tmp_brep = Brep.CreateFromCornerPoints(B(face.A), B(face.B), B(face.C), 0.000000000001)
                Else
                    tmp_brep = Brep.CreateFromCornerPoints(B(face.A), B(face.B), B(face.C), B(face.D), 0.000000000001)
                End If
                If tmp_brep IsNot Nothing Then
                    breps.Add(tmp_brep)
                End If
            Next

            ' Joining can yield several pieces, for example when faces were skipped; only the
            ' first piece is returned.
            Dim joins As Brep() = Brep.JoinBreps(breps, 0.0000000001)
            If joins Is Nothing Then Return Nothing
            If joins.Length = 0 Then Return Nothing

            Dim joined As Brep = joins(0)
            ' Adjacent coplanar triangles are merged, so a flat region ends up as one face instead
            ' of many.
            joined.MergeCoplanarFaces(0.00000001)

            Return joined
        End Function

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.FragmentPatch_24x24
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Saved definitions find the component by this GUID, so it must stay constant.
                Return New Guid("{CB56B26C-2595-4D03-BDB2-EB2E6AEBA82D}")
            End Get
        End Property
    End Class
End Namespace
