' Welds a mesh's vertices along edges according to an angle limit, with the angle's unit taken
' from the angle parameter. The unit flag is captured in BeforeSolveInstance and applied in
' SolveInstance. SolveInstance then welds a duplicate, so the incoming mesh is left as it was.
Option Strict On

Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshWeld
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Weld Mesh", "Weld", "Weld (merge) creases in a mesh", "Mesh", "Util")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshWeld_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{9F6D85C9-1143-4538-BCA7-69DCB11A74EF}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        ''' <summary>
        ''' Degrees flag passed from BeforeSolveInstance to every SolveInstance call within one
        ''' solution.
        ''' </summary>
        Private m_degrees As Boolean = False

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh to weld", GH_ParamAccess.item)
            ' The default is pi radians, which is 180 degrees.
            pManager.AddAngleParameter("Angle", "A", "Weld angle", GH_ParamAccess.item, Math.PI)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Result", "R", "Welded mesh", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub BeforeSolveInstance()
            ' Input 1 is the number parameter created by AddAngleParameter, and its UseDegrees
            ' setting decides whether conversion is needed.
            m_degrees = (DirectCast(Params.Input(1), Grasshopper.Kernel.Parameters.Param_Number)).UseDegrees
        End Sub
        Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
            Dim rhobj As Mesh = Nothing
            Dim rhang As Double
            If access.GetData(0, rhobj) AndAlso access.GetData(1, rhang) Then
                ' Conversion happens before Weld, which takes radians, so 180 entered in degrees
                ' becomes pi.
                If m_degrees Then rhang = RhinoMath.ToRadians(rhang)
                ' Duplicating keeps the upstream mesh, which other components may share,
                ' unchanged.
                rhobj = rhobj.DuplicateMesh()
                rhobj.Weld(rhang)
                access.SetData(0, rhobj)
            End If
        End Sub
    End Class
End Namespace
