Public Class CompFEM3Dat4

End Class
