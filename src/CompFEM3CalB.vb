Public Class CompFEM3CalB

End Class
