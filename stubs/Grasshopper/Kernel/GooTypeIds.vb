' Stand-in for Grasshopper (host of Surface Components): a GUID for each geometry goo type that GH_TypeLib names, so that
' GetType().GUID tells them apart (Mono gives every type without a GuidAttribute the zero GUID).
Imports System.Runtime.InteropServices

Namespace Grasshopper.Kernel.Types
  <Guid("1b261c7f-d877-5ff5-a6bd-3f0be50150eb")>
  Partial Public Class GH_Point
  End Class

  <Guid("639dd586-8a3a-5c3f-bac8-f89d90ebe7dd")>
  Partial Public Class GH_Line
  End Class

  <Guid("44469e97-db33-54a3-9085-c4cb6fea1a79")>
  Partial Public Class GH_Circle
  End Class

  <Guid("ce64f967-4365-549e-ae75-30bd1292ad65")>
  Partial Public Class GH_Curve
  End Class

  <Guid("25a4840b-6a05-5452-bc88-489b615df59f")>
  Partial Public Class GH_Box
  End Class

  <Guid("78b06ff1-232d-5a85-b85a-fd7e3ed22d49")>
  Partial Public Class GH_Surface
  End Class

  <Guid("dcae6c9b-43e0-5a0d-875e-8178592dc8c1")>
  Partial Public Class GH_Brep
  End Class

  <Guid("c72bc841-e961-55c4-90dd-8cf3b47c5363")>
  Partial Public Class GH_Mesh
  End Class
End Namespace
