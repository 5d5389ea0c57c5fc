Public Class Bars3EPVRPost

End Class
