''' <summary>
''' The host's part for every library, one command a job family (see README): what Excel, the
''' add-in's installer or a caller of ObviLin would do, and no more.
''' </summary>
Module Program

    Sub Main(args As String())
        Select Case If(args.Length > 0, args(0), "")
            Case "quotes" : Quotes.Run(args)
            Case "refedit" : RefEditCommand.Run()
            Case "settings", "registration", "update" : ManagerCommands.Run(args(0))
            Case "report", "toolbar" : ReportCommand.Run(args(0))
            Case "editor" : EditorCommand.Run()
            Case Else
                Console.WriteLine("usage: ExampleHost <command> (see README)")
        End Select
    End Sub

End Module
