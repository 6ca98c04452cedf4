Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Grasshopper.Kernel

''' <summary>
''' Describes the plug-in assembly to Grasshopper, which reads these overridden properties to
''' identify and present the library; every value is a fixed literal except Version.
''' </summary>
Public Class SurfaceComponentsInfo
  Inherits GH_AssemblyInfo

  ''' <summary>
  ''' Left empty because there is no state to set up.
  ''' </summary>
  Public Sub New()

  End Sub

  Public Overrides ReadOnly Property Name As String
    Get
      Return "Surface Components"
    End Get
  End Property

  Public Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      ' The icon comes from the project's embedded resources, so renaming or removing that
      ' resource breaks the build.
      Return My.Resources.SurfaceComponentsLibrary
    End Get
  End Property

  Public Overrides ReadOnly Property Description As String
    Get
      Return "Provides components for surface, brep and mesh operations"
    End Get
  End Property

  Public Overrides ReadOnly Property License As GH_LibraryLicense
    Get
      Return GH_LibraryLicense.supplied
    End Get
  End Property

  Public Overrides ReadOnly Property Version As String
    Get
      ' Version follows the running assembly's own version attributes, so it changes with each
      ' build rather than being edited here.
      Return Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Get
  End Property

  Public Overrides ReadOnly Property Id As Guid
    Get
      ' The GUID string is parsed on every call but always yields the same value, which keeps the
      ' library's identity stable.
      Return New Guid("{F1D28EEB-C3F6-47ce-A960-2DB91135FF94}")
    End Get
  End Property

  Public Overrides ReadOnly Property AuthorName As String
    Get
      Return "Example Design Studio"
    End Get
  End Property

  Public Overrides ReadOnly Property AuthorContact As String
    Get
      Return "https://support.example/c/grasshopper/"
    End Get
  End Property
End Class
