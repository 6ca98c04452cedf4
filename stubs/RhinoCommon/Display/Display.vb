' Stand-in for RhinoCommon (host of Surface Components): views and the display pipeline.
Namespace Rhino.Display
  Public Class RhinoViewport
  End Class

  Public Class DisplayPipeline
  End Class
End Namespace
