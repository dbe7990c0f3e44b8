Namespace SqlServerStandIn
    Module Listener
        Sub Main()
        End Sub
    End Module
End Namespace
