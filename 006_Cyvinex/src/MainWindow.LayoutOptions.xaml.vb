Imports System.Windows.Controls.Primitives
Imports BaseSetting
Imports UIHelper.DrawingContextHelpers
Imports Microsoft.Ink
Imports Bytescout.PDFRenderer

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '画面レイアウトオプション

End Class
