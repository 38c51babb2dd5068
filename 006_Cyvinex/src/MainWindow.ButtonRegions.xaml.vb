Option Strict On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits Window

#Region " 隠しボタン "

#End Region

#Region " メインボタン "

#Region " メインボタン ToggleButton "

#End Region

#Region " メインコマンドボタン "

#End Region

#Region " キャンバス領域 "

#End Region

#End Region

#Region " サブツールボタン "

#Region " サブツールボタン １コマン目 "

#End Region

#End Region

End Class
