Public Class CompFEM3Draw

End Class
