''' <summary>
''' Starts the application with visual styles and GDI-based text rendering, running the main form's
''' message loop until it closes.
''' </summary>
Friend NotInheritable Class Program
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Der Haupteinstiegspunkt für die Anwendung.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New WestWorld.MainForm())
    End Sub
End Class
