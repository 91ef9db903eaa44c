Module Principal

    ''' <summary>
    ''' The calling program hands the connection string and the faculty key, in that order.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Application.Run(New FPaquetes(args(0), args(1)))
    End Sub
End Module
