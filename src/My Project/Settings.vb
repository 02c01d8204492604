Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Replaces the connection string of the running process with the one the calling system
        ''' hands to the form.
        ''' </summary>
        Public WriteOnly Property ChangeConnectionString() As String
            Set(ByVal value As String)
                Me("conexion") = value
            End Set
        End Property
    End Class
End Namespace
