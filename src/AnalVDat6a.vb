Public Class AnalVDat6a

End Class
