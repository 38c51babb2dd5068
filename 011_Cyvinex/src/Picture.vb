Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports BaseSetting
Imports System.Windows.Markup
Imports System.Windows.Xps.Packaging
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class Picture
    Inherits System.Windows.Window
End Class
