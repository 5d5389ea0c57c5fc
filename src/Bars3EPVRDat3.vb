Public Class Bars3EPVRDat3

End Class
