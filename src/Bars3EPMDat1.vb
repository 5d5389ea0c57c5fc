Public Class Bars3EPMDat1

End Class
