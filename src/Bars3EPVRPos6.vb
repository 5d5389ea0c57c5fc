Public Class Bars3EPVRPos6

End Class
