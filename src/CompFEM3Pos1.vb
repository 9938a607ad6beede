Public Class CompFEM3Pos1

End Class
