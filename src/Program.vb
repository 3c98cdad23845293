''' <summary>
''' The loader's start. The host passes the connection string, user ID and school ID on the
''' command line, and FrmDataLoader reads them itself.
''' </summary>
Module Program

    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim form As New FrmDataLoader()
        ' A constructor that aborts has shown its message and closed the form, which disposes it.
        If Not form.IsDisposed Then
            Application.Run(form)
        End If
    End Sub

End Module
