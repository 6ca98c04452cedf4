' Finds the point on a brep nearest to a sample point and outputs that point, a normal there and
' the distance between them. Compute runs Brep.ClosestPoint and lets the kind of component hit
' (vertex, edge or face) pick one of the SolveResults factories. With tasks enabled, the pre-solve
' pass of SolveInstance queues a Compute task for each iteration with readable inputs, and the
' second pass collects the result. Otherwise Compute runs inline on the same inputs.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Threading.Tasks

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace AnalysisComponents
    Public Class Component_BRepClosestPoint
        Inherits GH_TaskCapableComponent(Of Component_BRepClosestPoint.SolveResults)

        '''<summary>Initializes a new instance of the Component_BRepClosestPoint class.</summary>
        Public Sub New()
            MyBase.New("Brep Closest Point", "Brep CP", "Find the closest point on a brep", "Surface", "Analysis")
            ' Tasks start off, so SolveInstance computes inline until UseTasks is turned on.
            Me.UseTasks = False
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddPointParameter("Point", "P", "Sample point", GH_ParamAccess.item)
            pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddPointParameter("Point", "P", "Closest point", GH_ParamAccess.item)
            pManager.AddVectorParameter("Normal", "N", "Normal direction at closest point", GH_ParamAccess.item)
            pManager.AddNumberParameter("Distance", "D", "Distance between sample point and Brep", GH_ParamAccess.item)
        End Sub

        ''' <summary>
        ''' Returns Nothing for a null brep without a message. Also returns Nothing, with an error
        ''' message, when the search fails or the component hit gives no result.
        ''' </summary>
        Private Function Compute(ByVal brep As Brep, ByVal point As Point3d) As SolveResults
            If brep Is Nothing Then Return Nothing

            Dim rc As SolveResults = Nothing

            Dim cp As Point3d
            Dim ci As ComponentIndex
            Dim s As Double
            Dim t As Double
            Dim n As Vector3d

            ' Double.MaxValue lifts the distance limit. On success ci names the component hit and
            ' s, t are its parameters; n is a face normal, or for an edge the edge tangent.
            ' Component types other than these three leave rc as Nothing.
            If brep.ClosestPoint(point, cp, ci, s, t, Double.MaxValue, n) Then
                Select Case ci.ComponentIndexType
                    Case ComponentIndexType.BrepVertex
                        rc = SolveResults.FromVertex(brep, point, ci.Index, cp)
                    Case ComponentIndexType.BrepEdge
                        rc = SolveResults.FromEdge(brep, point, ci.Index, s, cp, n)
                    Case ComponentIndexType.BrepFace
                        rc = SolveResults.FromFace(brep, point, ci.Index, s, t, cp, n)
                End Select
            End If

            If rc Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Could not find the closest point")
            End If

            Return rc
        End Function

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            ' One TaskList entry is added per iteration, Nothing when an input is missing, so the
            ' second pass can match each iteration to its task.
            If Me.InPreSolve Then
                Dim P As Point3d
                Dim brep As Brep = Nothing
                If Not DA.GetData(0, P) OrElse Not DA.GetData(1, brep) Then
                    Me.TaskList.Add(Nothing)
                    Return
                End If
                Dim t As Task(Of SolveResults) = Task.Run(Function() Compute(brep, P), Me.CancelToken)
                Me.TaskList.Add(t)
                Return
            End If
            Dim solve_result As SolveResults = Nothing
            ' False when no queued result exists, as when tasks are off; the inputs are then read
            ' again and Compute runs on this thread.
            If Not GetSolveResults(DA, solve_result) Then
                Dim P As Point3d
                Dim brep As Brep = Nothing
                If Not DA.GetData(0, P) OrElse Not DA.GetData(1, brep) Then
                    Return
                End If

                solve_result = Compute(brep, P)
            End If
            If solve_result IsNot Nothing Then
                DA.SetData(0, solve_result.Point)
                DA.SetData(1, solve_result.Normal)
                DA.SetData(2, solve_result.Distance)
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.quarternary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4BEEAD95-8AA2-4613-8BB9-24758A0F5C4C}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.BRepClosestPoint_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
            Get
                Return {"CP", "Nearest"}
            End Get
        End Property

        Public Class SolveResults
            Sub New(ByVal point As Point3d, ByVal normal As Vector3d, ByVal distance As Double)
                _Point = point
                _Normal = normal
                _Distance = distance
            End Sub

            Public ReadOnly Property Point As Point3d
            Public ReadOnly Property Normal As Vector3d
            Public ReadOnly Property Distance As Double

            Friend Shared Function FromVertex(ByVal brep As Brep, ByVal point As Point3d, ByVal vertex_index As Integer, ByVal vertex_point As Point3d) As SolveResults
                ' A vertex has no single normal, so Vector3d.Zero is output. For example, a sample
                ' at (3,4,0) and a vertex at the origin give a distance of 5.
                Return New SolveResults(vertex_point, Vector3d.Zero, point.DistanceTo(vertex_point))
            End Function
            Friend Shared Function FromEdge(ByVal brep As Brep, ByVal point As Point3d, ByVal edge_index As Integer, ByVal s As Double, ByVal edge_point As Point3d, ByVal edge_tangent As Vector3d) As SolveResults
                ' The normal comes from the first adjacent face rather than the edge tangent: the
                ' edge point is projected onto that face and NormalAt is evaluated at the u,v
                ' found there.
                Dim afs = brep.Edges(edge_index).AdjacentFaces()

                ' An edge with no adjacent faces, or a failed projection, yields Nothing, which
                ' Compute reports as an error.
                If afs.Length > 0 Then
                    Dim f = brep.Faces(afs(0))
                    Dim u, v As Double
                    If f.ClosestPoint(edge_point, u, v) Then
                        Return New SolveResults(edge_point, f.NormalAt(u, v), edge_point.DistanceTo(point))
                    End If
                End If

                Return Nothing
            End Function
            Friend Shared Function FromFace(ByVal brep As Brep, ByVal point As Point3d, ByVal face_index As Integer, ByVal s As Double, ByVal t As Double, ByVal face_point As Point3d, ByVal face_normal As Vector3d) As SolveResults
                ' The face normal from Brep.ClosestPoint is used as is. A sample at (0,0,5) over a
                ' face in the XY plane covering the origin gives (0,0,0) and a distance of 5.
                Return New SolveResults(face_point, face_normal, point.DistanceTo(face_point))
            End Function
        End Class
    End Class
End Namespace
