' Provides Grasshopper components that split Breps and perform solid trim, union, intersection and
' difference, each writing a list of Breps to output 0. Split, split-multiple and trim keep a
' working list seeded with the input shape and replace it with the new fragments after each
' cutter, so later cutters act on the pieces left by earlier ones. Union, intersection and
' difference first pass every input through the shared EnsureCorrectBrep on
' Component_BooleanDifference. Intersection and difference then hand the cleaned sets to nested
' manager classes that keep the current result in a public list field. When an operation yields
' nothing, the components mostly fall back to the unchanged input rather than dropping it.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.DocObjects.Tables
Imports Rhino.Geometry
Imports System.Drawing

Namespace SolidComponents

    ''' <summary>
    ''' Split a Brep with another Brep.
    ''' </summary>
    Public Class Component_SplitBrep
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_SplitBrep" /> class.
        ''' </summary>
        Public Sub New()
            ' Arguments are name, nickname, description, category and subcategory, so every
            ' component in this file appears under Intersect > Shape.
            MyBase.New("Split Brep", "Split", "Split one brep with another.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Brep", "B", "Brep to split", GH_ParamAccess.item)
            pManager.AddBrepParameter("Cutter", "C", "Cutting shape", GH_ParamAccess.item)
            ' The cutter is optional so that the component still produces output when nothing is
            ' connected to it.
            pManager.Param(1).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Brep fragments", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim source As Brep = Nothing, cutter As Brep = Nothing
            If Not DA.GetData(0, source) Then Return
            ' A missing or null cutter passes the source through as a one-element list, so
            ' downstream components still receive a list.
            If Not DA.GetData(1, cutter) OrElse cutter Is Nothing Then
                DA.SetDataList(0, New Brep() {source})
                Return
            End If

            ' Brep.Split uses the document's absolute tolerance and returns the fragments, or null
            ' or an empty array when no split happens.
            Dim results As Brep() = source.[Split](cutter, GH_Component.DocumentTolerance())

            ' On failure the source is passed through with a warning. Unlike the multiple-cutter
            ' version, a one-piece result is accepted here as it stands.
            If results Is Nothing OrElse results.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Split did not succeed")
                DA.SetDataList(0, New Brep() {source})
                Return
            End If

            DA.SetDataList(0, results)
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' Combines the primary and obscure exposure flags, which sets this component apart
                ' from the Boolean components below that use primary alone.
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' The GUID identifies the component in saved definitions, so it must stay the same
                ' for existing files to load it.
                Return New Guid("{EF6B26F4-F820-48D6-B0C5-85898EF8888B}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.SplitSolid_24x24
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Split a Brep with a set of Brep cutters.
    ''' </summary>
    Public Class Component_SplitBrepMultiple
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_SplitBrepMultiple" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("Split Brep Multiple", "SplitMul", "Split one brep with a bunch of others.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Brep", "B", "Brep to split", GH_ParamAccess.item)
            pManager.AddBrepParameter("Cutters", "C", "Cutting shapes", GH_ParamAccess.list)
            ' Cutters are optional. With no cutter data, GetDataList fails and the source is
            ' passed through unchanged.
            pManager.Param(1).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Brep fragments", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)
            Dim source As Brep = Nothing
            Dim cutters = New List(Of Brep)()

            If Not access.GetData(0, source) Then Return
            If Not access.GetDataList(1, cutters) Then
                access.SetDataList(0, New Brep() {source})
                Return
            End If

            ' The working list starts with only the source. For example, if cutter 1 splits it
            ' into 2 pieces and cutter 2 then splits one of those into 3, the output holds 4
            ' fragments.
            Dim results = New List(Of Brep)()
            results.Add(source)
            Dim tolerance As Double = GH_Component.DocumentTolerance()

            ' iterate over cutters 
            For index = 0 To cutters.Count - 1
                Dim cutter As Brep = cutters(index)
                ' split all current fragments with current cutter 
                Dim post_cutting = New List(Of Brep)()
                ' Every fragment from the previous pass is split by the current cutter, so the
                ' order of the cutters decides which pieces each one sees.
                For j = 0 To results.Count - 1
                    Dim pieces As Brep() = results(j).[Split](cutter, tolerance)
                    ' Fewer than two pieces is treated as no split, and the existing fragment is
                    ' kept in place of a one-piece copy.
                    If pieces Is Nothing OrElse pieces.Length < 2 Then
                        post_cutting.Add(results(j))
                    Else
                        For Each piece In pieces
                            post_cutting.Add(piece)
                        Next
                    End If
                Next

                ' replace results with new fragments 
                results = post_cutting
            Next

            access.SetDataList(0, results)
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{03F22640-FF80-484E-BB53-A4025C5FAA07}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.SplitSolidMultiple_24x24
            End Get
        End Property

        ''' <summary>
        ''' Holds a list of integers that is never changed in place: AddIndex returns either this
        ''' instance or a new, longer one.
        ''' </summary>
        Private Class Topology

            Private ReadOnly _set As Integer()

            Public Sub New()
                ' In VB the bound 0 creates a one-element array, so a new Topology already
                ' contains the index 0.
                Me._set = New Integer(0) {}
            End Sub

            Private Sub New(topology As Integer())
                Me._set = topology
            End Sub

            Public Function AddIndex(index As Integer) As Topology
                ' An index that is already present returns the same instance. This keeps the list
                ' free of duplicates without copying.
                Select Case Me._set.Contains(index)
                    Case True
                        Return Me
                    Case False
                        ' Builds an array one element longer, copies the old values and appends
                        ' the new index. For example, {0,3} plus 5 gives a new Topology {0,3,5},
                        ' while {0,3} plus 3 returns the original.
                        Dim ip As Integer() = CType(Array.CreateInstance(GetType(Integer), Me._set.Length + 1), Integer())
                        Array.Copy(Me._set, ip, Me._set.Length)
                        ip(ip.Length - 1) = index
                        Return New Topology(ip)
                End Select
            End Function

            Public Overrides Function ToString() As String
                ' Joins the indices with commas, so {0,3,5} becomes "0,3,5". An empty list gives
                ' an empty string.
                Return If(Me._set.Length = 0, String.Empty, String.Join(",", Me._set))
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Cut holes in a shape with a set of cutters. 
    ''' </summary>
    Public Class Component_BooleanTrim
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_BooleanTrim" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("Trim Solid", "Trim", "Cut holes into a shape with a set of solid cutters.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Shape", "S", "Shape to trim", GH_ParamAccess.item)
            pManager.AddBrepParameter("Cutters", "T", "Trimming shapes", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Shape with holes", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim shape As Brep = Nothing
            Dim cutters As New List(Of Brep)

            If Not DA.GetData(0, shape) Then Return
            ' Both the shape and the cutters are required. If either is missing, nothing is
            ' written to the output.
            If Not DA.GetDataList(1, cutters) Then Return

            'Test for closed brep cutters and remove all non-solids
            For i As Integer = cutters.Count - 1 To 0 Step -1
                If cutters(i) Is Nothing Then
                    cutters.RemoveAt(i)
                ElseIf Not cutters(i).IsSolid Then
                    cutters.RemoveAt(i)
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "It is only possible to trim with closed Breps")
                End If
            Next

            Dim tolerance As Double = GH_Component.DocumentTolerance()
            Dim fragments As New List(Of Brep)
            ' The fragments list starts with the whole shape and is replaced after each cutter.
            ' Each later cutter therefore splits the pieces that survived earlier cutters.
            fragments.Add(shape)

            'We are going to split the breps in 'fragments' with the breps in 'cutters' and constantly update 'fragments' with fragments without cutter insides.
            For Each cutter As Brep In cutters
                If cutter Is Nothing Then Continue For
                Dim filtered As New List(Of Brep)
                For Each cand As Brep In fragments
                    Dim pieces As Brep() = cand.[Split](cutter, tolerance)
                    ' When a split fails, the candidate is kept whole, so no hole is cut into it
                    ' by this cutter.
                    If pieces Is Nothing OrElse pieces.Length = 0 Then
                        filtered.Add(cand)
                        Continue For
                    End If
                    For Each piece As Brep In pieces
                        ' Pieces lying inside the cutter are the material to remove and are left
                        ' out. Every other piece is kept.
                        If IsInside(piece, cutter, tolerance) = False Then
                            filtered.Add(piece)
                        End If
                    Next
                Next
                fragments = filtered
            Next

            DA.SetDataList(0, fragments)
        End Sub

        ''' <summary>
        ''' Returns True only when every vertex of the shape lies inside or on the container,
        ''' because strictlyIn is False. Only vertices are sampled, not face interiors. A shape with
        ''' no vertices returns True because the loop never runs.
        ''' </summary>
        Private Function IsInside(shape As Brep, container As Brep, tolerance As Double) As Boolean
            For Each vertex As Point3d In shape.DuplicateVertices()
                If Not container.IsPointInside(vertex, tolerance, False) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{F0B70E8E-7337-4ce4-A7BB-317FC971F918}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.BooleanTrim_24x24
            End Get
        End Property

    End Class

    Public Class Component_BooleanUnion
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_BooleanUnion" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Union", "SUnion", "Perform a solid union on a set of Breps.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Breps", "B", "Breps to union", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Union result", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            ' Inputs are read as GH_Brep wrappers so that EnsureCorrectBrep can reject null
            ' wrappers and null values before any geometry work.
            Dim goos As New List(Of GH_Brep)()
            If Not DA.GetDataList(0, goos) Then Return

            'Evaluate breps after fixing them.
            'Discard inputs that could not be converted into proper geometry.
            Dim breps As New List(Of Brep)()
            For Each goo As GH_Brep In goos
                ' Reuses the cleaning helper on Component_BooleanDifference. The result is a
                ' duplicate with kinky faces split and outward orientation, so the input geometry
                ' is left untouched.
                Dim fixedBrep As Brep = Component_BooleanDifference.EnsureCorrectBrep(goo)
                If fixedBrep IsNot Nothing Then
                    breps.Add(fixedBrep)
                End If
            Next
            ' Reached when every input was null. A warning is shown and nothing is written.
            If breps.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No Brep geometry could be reconstructed")
                Return
            End If

            'A single Brep is passed through unchanged
            If breps.Count = 1 Then
                ' The single Brep written here is the cleaned duplicate, not the original input
                ' object.
                DA.SetDataList(0, breps)
                Return
            End If

            'Solve regular case
            Dim results As Brep() = Brep.CreateBooleanUnion(breps, GH_Component.DocumentTolerance())
            If results Is Nothing OrElse results.Length = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Union set is empty.")
            End If

            ' The result is written even when it is null or empty, after the warning above.
            DA.SetDataList(0, results)
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{10434A15-DA85-4281-BB64-A2B3A995B9C6}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.BooleanUnion_24x24
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Intersect two Brep sets.
    ''' </summary>
    Public Class Component_BooleanIntersection
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_BooleanIntersection" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Intersection", "SInt", "Perform a solid intersection on two Brep sets.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Breps A", "A", "First Brep set", GH_ParamAccess.list)
            pManager.AddBrepParameter("Breps B", "B", "Second Brep set", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Intersection result", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim setAgoos As New List(Of GH_Brep)()
            Dim setBgoos As New List(Of GH_Brep)()
            If Not DA.GetDataList(0, setAgoos) Then Return
            If Not DA.GetDataList(1, setBgoos) Then Return

            'Evaluate breps after fixing them.
            'Discard inputs that could not be converted into proper geometry.
            Dim setA As New List(Of Brep)(setAgoos.Count)
            For Each goo As GH_Brep In setAgoos
                Dim fixedBrep As Brep = Component_BooleanDifference.EnsureCorrectBrep(goo)
                If fixedBrep IsNot Nothing Then
                    setA.Add(fixedBrep)
                End If
            Next
            Dim setB As New List(Of Brep)(setBgoos.Count)
            For Each goo As GH_Brep In setBgoos
                Dim fixedBrep As Brep = Component_BooleanDifference.EnsureCorrectBrep(goo)
                If fixedBrep IsNot Nothing Then
                    setB.Add(fixedBrep)
                End If
            Next
            ' These checks run after cleaning, so a set made up only of null inputs counts as
            ' empty and stops the solution.
            If setA.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "First Brep set is empty")
                Return
            End If
            If setB.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Second Brep set is empty")
                Return
            End If

            'Solve the intersection
            Dim manager As New SolidIntersectionManager(setA)
            manager.PerformIntersection(setB)

            If manager.m_breps Is Nothing OrElse manager.m_breps.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Intersection set is empty")
            End If

            DA.SetDataList(0, manager.m_breps)
        End Sub


        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{5723C845-CAFC-442d-A667-8C76532845E6}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.BooleanIntersection_24x24
            End Get
        End Property

        ''' <summary>
        ''' Holds the current Brep set in m_breps. The single-cutter PerformIntersection reads that
        ''' set without changing it, and the set overload replaces it once all cutters are done.
        ''' </summary>
        Protected Class SolidIntersectionManager

            ''' <summary>
            ''' This public field is read directly by the component after PerformIntersection.
            ''' </summary>
            Public m_breps As List(Of Brep)

            Public Sub New()
                m_breps = New List(Of Brep)()
            End Sub

            Public Sub New(shape As Brep)
                m_breps = New List(Of Brep)()
                m_breps.Add(shape)
            End Sub

            Public Sub New(shape As IEnumerable(Of Brep))
                m_breps = New List(Of Brep)()
                m_breps.AddRange(shape)
            End Sub

            ''' <summary>
            ''' Intersects each stored candidate with one cutter separately and returns the combined
            ''' pieces. m_breps itself is not changed by this overload.
            ''' </summary>
            Public Function PerformIntersection(cutter As Brep) As List(Of Brep)
                Dim results As New List(Of Brep)()

                For Each candidate As Brep In m_breps
                    Dim result As Brep() = Brep.CreateBooleanIntersection(New Brep() {candidate}, New Brep() {cutter}, GH_Component.DocumentTolerance())
                    ' When the Boolean call yields nothing, a containment test on a single vertex
                    ' is used as a fallback. A candidate whose first vertex is strictly inside the
                    ' cutter, within 0.001, counts as the whole intersection; otherwise, if the
                    ' cutter's first vertex is strictly inside the candidate, the cutter counts as
                    ' the intersection.
                    If result Is Nothing OrElse result.Length = 0 Then
                        'Act as if GH wants to, in case breps do overlap
                        If cutter.IsPointInside(candidate.Vertices(0).Location, 0.001, True) Then
                            result = New Brep() {candidate}
                        ElseIf candidate.IsPointInside(cutter.Vertices(0).Location, 0.001, True) Then
                            result = New Brep() {cutter}
                        End If
                    End If
                    ' If neither containment test matches, result stays null or empty and this
                    ' candidate adds nothing.
                    If result IsNot Nothing Then
                        results.AddRange(result)
                    End If
                Next

                Return results
            End Function

            ''' <summary>
            ''' Every cutter is applied to the same original set rather than to the previous
            ''' cutter's output. m_breps is replaced only after all cutters have been processed.
            ''' </summary>
            Public Sub PerformIntersection(cutters As IEnumerable(Of Brep))
                Dim results As New List(Of Brep)()
                For Each cutter As Brep In cutters
                    results.AddRange(PerformIntersection(cutter))
                Next
                Me.m_breps = results
            End Sub

        End Class

    End Class


    ''' <summary>
    ''' Cut holes in a shape with a set of cutters. 
    ''' </summary>
    Public Class Component_BooleanDifference
        Inherits GH_Component

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Component_BooleanDifference" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Difference", "SDiff", "Perform a solid difference on two Brep sets.", "Intersect", "Shape")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddBrepParameter("Breps A", "A", "First Brep set", GH_ParamAccess.list)
            pManager.AddBrepParameter("Breps B", "B", "Second Brep set", GH_ParamAccess.list)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddBrepParameter("Result", "R", "Difference result", GH_ParamAccess.list)
        End Sub

        ''' <summary>
        ''' Returns Nothing for a null wrapper or a null value. Otherwise it works on a duplicate,
        ''' so upstream geometry is not modified.
        ''' </summary>
        Public Shared Function EnsureCorrectBrep(goo As GH_Brep) As Brep
            If goo Is Nothing Then Return Nothing
            If goo.Value Is Nothing Then Return Nothing
            Dim duplicate As Brep = goo.Value.DuplicateBrep()
            ' The document angle tolerance is clamped to between 0.1 and 2 degrees, expressed in
            ' radians, before faces are split at kinks. For example, a 5 degree tolerance becomes
            ' 2 degrees, and 0.01 degrees becomes 0.1 degrees.
            Dim tolerance As Double = GH_Component.DocumentAngleTolerance()
            duplicate.Faces.SplitKinkyFaces(Rhino.RhinoMath.Clamp(tolerance, Rhino.RhinoMath.ToRadians(0.1), Rhino.RhinoMath.ToRadians(2.0)), True)
            ' A solid whose normals point inward is flipped so that every cleaned solid faces
            ' outward before the Boolean operations.
            If duplicate.SolidOrientation = Rhino.Geometry.BrepSolidOrientation.Inward Then
                duplicate.Flip()
            End If
            Return duplicate
        End Function

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim setAgoos As New List(Of GH_Brep)()
            Dim setBgoos As New List(Of GH_Brep)()
            If Not DA.GetDataList(0, setAgoos) Then Return
            If Not DA.GetDataList(1, setBgoos) Then Return

            'Evaluate breps after fixing them.
            'Discard inputs that could not be converted into proper geometry.
            Dim setA As New List(Of Brep)(setAgoos.Count)
            For Each goo As GH_Brep In setAgoos
                Dim fixedBrep As Brep = EnsureCorrectBrep(goo)
                If fixedBrep IsNot Nothing Then
                    setA.Add(fixedBrep)
                End If
            Next
            Dim setB As New List(Of Brep)(setBgoos.Count)
            For Each goo As GH_Brep In setBgoos
                Dim fixedBrep As Brep = EnsureCorrectBrep(goo)
                If fixedBrep IsNot Nothing Then
                    setB.Add(fixedBrep)
                End If
            Next
            ' As in the intersection component, these checks run after cleaning, so sets holding
            ' only nulls stop the solution with a warning.
            If setA.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "First Brep set is empty")
                Return
            End If
            If setB.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Second Brep set is empty")
                Return
            End If

            'Solve the Boolean Difference
            Dim manager As New SolidDifferenceManager(setA)
            manager.PerformDifference(setB)

            If manager.m_breps Is Nothing OrElse manager.m_breps.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Difference set is empty")
            End If

            DA.SetDataList(0, manager.m_breps)
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{FAB11C30-2D9C-4d15-AB3C-2289F1AE5C21}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.BooleanDifference_24x24
            End Get
        End Property

        ''' <summary>
        ''' Keeps the working set in m_breps, and each single-cutter difference replaces it with the
        ''' new pieces.
        ''' </summary>
        Protected Class SolidDifferenceManager

            Public m_breps As List(Of Brep)

            Public Sub New()
                m_breps = New List(Of Brep)()
            End Sub

            Public Sub New(shape As Brep)
                m_breps = New List(Of Brep)()
                m_breps.Add(shape)
            End Sub

            Public Sub New(shape As IEnumerable(Of Brep))
                m_breps = New List(Of Brep)()
                m_breps.AddRange(shape)
            End Sub

            Public Sub PerformDifference(cutter As Brep)
                Dim results As New List(Of Brep)()

                For Each candidate As Brep In m_breps
                    ' Each candidate is differenced on its own with single-element arrays at the
                    ' document tolerance.
                    Dim result As Brep() = Brep.CreateBooleanDifference(New Brep() {candidate}, New Brep() {cutter}, GH_Component.DocumentTolerance())
                    ' A null or empty result keeps the candidate unchanged, so a cutter that
                    ' produces no difference leaves that Brep in the set.
                    If result Is Nothing OrElse result.Length = 0 Then
                        results.Add(candidate)
                    Else
                        results.AddRange(result)
                    End If
                Next

                ' Replacing the field here is what lets the next cutter in the set overload work
                ' on these pieces.
                Me.m_breps = results
            End Sub

            Public Sub PerformDifference(cutters As IEnumerable(Of Brep))
                ' Applies the cutters in sequence, each on the set left by the one before, so the
                ' order of set B can affect how many pieces result.
                For Each cutter As Brep In cutters
                    PerformDifference(cutter)
                Next
            End Sub
        End Class
    End Class

End Namespace
