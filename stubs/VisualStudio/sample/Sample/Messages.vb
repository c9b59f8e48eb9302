Module Messages

    Function Greeting(name As String) As String
        If name = "" Then
            Return "Hello, whoever you are!"
        End If
        Return "Hello, " & name & "!"
    End Function

End Module
