Partial Class UINImageList

End Class
