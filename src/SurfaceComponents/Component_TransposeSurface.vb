Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry

Namespace SurfaceComponents

    ''' <summary>
    ''' Takes one surface and outputs a copy with its U and V parameter directions swapped, along
    ''' with that copy's two domains.
    ''' </summary>
    Public Class Component_TransposeSurface
        Inherits GH_Component

        Public Sub New()
            ' The arguments are the display name, nickname, description, tab and panel.
            MyBase.New("Transpose Surface", "Transpose", "Transpose surface parameterization (swap U and V)", "Surface", "Util")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Surface to transpose", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Transposed surface", GH_ParamAccess.item)
            ' SolveInstance writes to outputs 1 and 2 by index, so the order of the U and V
            ' outputs here must match those indices.
            pManager.AddIntervalParameter("U", "U", "{u} domain of transposed surface", GH_ParamAccess.item)
            pManager.AddIntervalParameter("V", "V", "{v} domain of transposed surface", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim SurfaceGoo As GH_Surface = Nothing
            ' When no surface arrives, the method returns without setting any output.
            If Not DA.GetData(0, SurfaceGoo) Then
                Return
            End If

            ' The surface is duplicated first so the transpose does not change upstream data or
            ' keep the document reference.
            SurfaceGoo = SurfaceGoo.DuplicateSurface()
            SurfaceGoo.ReferenceID = Guid.Empty
            ' True makes the face transpose in place; the returned surface is ignored.
            SurfaceGoo.Face.Transpose(True)
            DA.SetData(0, SurfaceGoo)

            ' The domains are read after transposing, so U is the former V domain.
            DA.SetData(1, SurfaceGoo.Face.Domain(0))
            ' Likewise, V is the former U domain: a surface with U from 0 to 10 and V from 0 to 5
            ' gives U from 0 to 5 and V from 0 to 10.
            DA.SetData(2, SurfaceGoo.Face.Domain(1))
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' The Or combines the quarternary panel section with the obscure flag.
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' Grasshopper matches saved definitions to this component by this fixed
                ' identifier, so it must never change.
                Return New Guid("{f0e090d5-7c99-4bce-8830-6a0f1b311e63}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.TransposeSurface_24x24
            End Get
        End Property
    End Class

End Namespace
