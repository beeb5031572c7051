''' <summary>
''' Borderless window that shows the splash image while the main window is being built.
''' </summary>
Public Class Form_SplashScreen
    Inherits Form

    Public Sub New()
        Dim oImage As Image = My.Resources.SplashScreen
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        ClientSize = oImage.Size
        BackgroundImage = oImage
        BackgroundImageLayout = ImageLayout.Stretch
    End Sub

End Class
