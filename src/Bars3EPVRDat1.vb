Public Class Bars3EPVRDat1

End Class
