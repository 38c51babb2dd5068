' Declares the WinSave window class, which adds no members here.
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf
Imports Xceed.Wpf.Toolkit.Panels
Imports Xceed.Wpf.Toolkit.Primitives
Imports System.Windows

Public Class WinSave

End Class
