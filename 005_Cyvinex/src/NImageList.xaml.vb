Partial Public Class NImageList

End Class
