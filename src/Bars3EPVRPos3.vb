Public Class Bars3EPVRPos3

End Class
