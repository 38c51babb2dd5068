''' <summary>
''' The start: the compare window in a WPF Application of its own. Arguments: -v &lt;video&gt; (one
''' per patient video), -c &lt;karte no.&gt;, -d &lt;device&gt;.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Dim App As New System.Windows.Application
        App.Run(New MainWindow)
    End Sub
End Module
