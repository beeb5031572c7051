''' <summary>
''' Renderer of the main window's menu strip.
''' </summary>
Public Class MyToolStripRenderer
    Inherits ToolStripProfessionalRenderer

End Class
