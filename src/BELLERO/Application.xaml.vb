Namespace BELLERO
    ' The start of the scanner window: Application.xaml opens MainWindow.
    Partial Public Class Application
    End Class
End Namespace
