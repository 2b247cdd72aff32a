''' <summary>
''' Empty class body that adds no members or behavior of its own.
''' </summary>
Public Class SplashScreenJalberen

End Class
