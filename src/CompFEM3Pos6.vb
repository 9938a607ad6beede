Public Class CompFEM3Pos6

End Class
