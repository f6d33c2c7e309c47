Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' The host hands its connection string to each dialog, which stores it here for the run, so
        ''' every later read of escolarConnectionString returns it.
        ''' </summary>
        Public WriteOnly Property ChangeConnectionString() As String
            Set(ByVal value As String)
                Me("escolarConnectionString") = value
            End Set
        End Property
    End Class
End Namespace
