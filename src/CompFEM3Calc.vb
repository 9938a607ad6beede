Public Class CompFEM3Calc

End Class
