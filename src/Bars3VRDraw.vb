Public Class Bars3VRDraw

End Class
