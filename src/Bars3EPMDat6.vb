Public Class Bars3EPMDat6

End Class
