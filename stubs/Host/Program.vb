' Stand-in host program: Host.exe DATABASE [LOGON] opens the database, loads every plug-in in
' Plugins\ beside it, logs the user on and shows the main window.
Module Program

    <STAThread>
    Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Dim app As New Act.UI.ActApplication(If(args.Length > 0, args(0), IO.Path.Combine(Application.StartupPath, "demo.pad")))
        app.LoadPlugins(IO.Path.Combine(Application.StartupPath, "Plugins"))
        If args.Length > 1 Then app.Logon(args(1))
        Application.Run(app)
    End Sub

End Module
