' Unwelds (splits) a mesh's shared vertices along edges according to an angle limit, which may be
' given in degrees or radians. BeforeSolveInstance records the angle parameter's unit choice once
' per solution. SolveInstance uses that flag to convert the angle before unwelding a duplicate of
' the input mesh.
Option Strict On

Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshUnweld
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Unweld Mesh", "Unweld", "Unweld (split) creases in a mesh", "Mesh", "Util")
        End Sub
        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.MeshUnweld_24x24
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{47814A17-CA9E-4305-9400-3A9C8D71C19D}")
            End Get
        End Property
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        ''' <summary>
        ''' Set by BeforeSolveInstance and read by each SolveInstance call of the same solution;
        ''' True means the angle arrives in degrees.
        ''' </summary>
        Private m_degrees As Boolean = False
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "Mesh to unweld", GH_ParamAccess.item)
            ' The default is a quarter turn, given in radians.
            pManager.AddAngleParameter("Angle", "A", "Unweld angle", GH_ParamAccess.item, 0.5 * Math.PI)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.AddMeshParameter("Result", "R", "Unwelded mesh", GH_ParamAccess.item)
        End Sub
        Protected Overrides Sub BeforeSolveInstance()
            ' The cast matches the number parameter that AddAngleParameter registers at input 1.
            ' Reading the flag before any item is solved keeps every iteration on the same unit.
            m_degrees = (DirectCast(Params.Input(1), Grasshopper.Kernel.Parameters.Param_Number)).UseDegrees
        End Sub
        Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)
            Dim rhobj As Mesh = Nothing
            Dim rhang As Double = 0.0
            If access.GetData(0, rhobj) AndAlso access.GetData(1, rhang) Then
                ' Example: 90 with degrees enabled becomes about 1.5708 radians.
                If m_degrees Then rhang = RhinoMath.ToRadians(rhang)
                ' Working on a duplicate leaves the incoming mesh untouched, since Grasshopper may
                ' share it with other components.
                rhobj = rhobj.DuplicateMesh()
                rhobj.Unweld(rhang, True)
                access.SetData(0, rhobj)
            End If
        End Sub
    End Class
End Namespace
