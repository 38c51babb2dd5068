' Ties the MainWindow partial class to its XAML markup. InitializeComponent loads the markup
' resource through Application.LoadComponent, and the _contentLoaded flag makes any call after the
' first return early, so the markup is never loaded twice. The Friend WithEvents fields hold the
' named controls, and because they are WithEvents, any Handles clauses elsewhere in the partial
' class attach whenever a field is assigned. _CreateDelegate turns a handler name into a delegate
' bound to this window.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents CmdSCDown As System.Windows.Controls.Button
    Friend WithEvents Top2Grid As System.Windows.Controls.Grid
    Friend WithEvents Top2SP As System.Windows.Controls.StackPanel
    Friend WithEvents CmdShowImageList As System.Windows.Controls.Button
    Friend WithEvents CmdShowSummaryList As System.Windows.Controls.Button
    Friend WithEvents CmdScreenSetting As System.Windows.Controls.Button
    Friend WithEvents CmdSliMinus As System.Windows.Controls.Button
    Friend WithEvents SliThumSize As System.Windows.Controls.Slider
    Friend WithEvents CmdSliPlus As System.Windows.Controls.Button
    Friend WithEvents tThumSize As System.Windows.Controls.TextBlock
    Friend WithEvents CmdCal As System.Windows.Controls.Button
    Friend WithEvents CmdDate As System.Windows.Controls.Button
    Friend WithEvents Top3Grid As System.Windows.Controls.Grid
    Friend WithEvents CmdPExport As System.Windows.Controls.Button
    Friend WithEvents CmdPFileCopy As System.Windows.Controls.Button
    Friend WithEvents CmdPImageCopy As System.Windows.Controls.Button
    Friend WithEvents CmdPAll As System.Windows.Controls.Button
    Friend WithEvents CmdPDelete As System.Windows.Controls.Button
    Friend WithEvents CmdPLRHanten As System.Windows.Controls.Button
    Friend WithEvents CmdPUDHanten As System.Windows.Controls.Button
    Friend WithEvents CmdPHanten As System.Windows.Controls.Button
    Friend WithEvents CmdKaitenR90 As System.Windows.Controls.Button
    Friend WithEvents CmdKaitenL90 As System.Windows.Controls.Button
    Friend WithEvents CmdKaiten180 As System.Windows.Controls.Button
    Friend WithEvents CmdPFusen As System.Windows.Controls.Button
    ''' <summary>
    ''' Among the declared controls, this is the only ToggleButton, so it keeps a checked state
    ''' rather than just raising Click.
    ''' </summary>
    Friend WithEvents CmdLayoutAuto As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents MainPanel As System.Windows.Controls.Grid
    Friend WithEvents ImgDropArea As System.Windows.Controls.Border
    Friend WithEvents SHyoji As System.Windows.Controls.Grid
    Friend WithEvents CmdOClose As System.Windows.Controls.Button
    Friend WithEvents VWL As System.Windows.Controls.WrapPanel

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/de;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' The handler is looked up by name as an instance method of Me. If no method matches
        ' delegateType, CreateDelegate throws an ArgumentException instead of returning Nothing.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
