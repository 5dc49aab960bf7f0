' Opens Form_Connector as a modal dialog and disposes it once it is closed.
Option Explicit On
Option Strict On
Namespace ShearWalls
Module DialogModule
    Sub testConnectorForm()
        Dim con As New Form_Connector
        con.ShowDialog()
        con.Dispose()
    End Sub
End Module
End Namespace
