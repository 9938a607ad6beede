Public Class CompFEM3Vol

End Class
