''' <summary>
''' A calling program of the library: its main form opens the database through clsMyApp, records
''' its menu and shows the menu rows read back.
''' </summary>
Module Program
    Public myApp As New clsMyApp

    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New frmMain)
    End Sub
End Module
