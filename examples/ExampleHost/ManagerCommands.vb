Imports BacktestingXLLibrary

''' <summary>
''' settings, registration, update: the add-in's buttons for these jobs. The host's part is
''' ExcelHost.Start (registry values, stand-in Excel, MyExcel, product); then the manager is called
''' as the add-in calls it. The settings dialog is not modal, so the message loop runs until it
''' closes. update asks the vendor's server for BacktestingXLPro.version (run it with http_proxy
''' pointing at the stand-in web server).
''' </summary>
Module ManagerCommands

    Sub Run(command As String)
        ExcelHost.Start()
        Dim manager As New BacktestingXLManager
        Select Case command
            Case "settings"
                manager.RunSettings()
                ExcelHost.WaitForWindows()
            Case "registration"
                manager.RunRegistration()
            Case "update"
                manager.RunAutoupdate(True)
        End Select
    End Sub

End Module
