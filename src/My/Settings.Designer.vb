Namespace My
    ''' <summary>The project's settings; it has none of its own.</summary>
    Friend NotInheritable Class MySettings
        Private Shared ReadOnly oDefault As New MySettings

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return oDefault
            End Get
        End Property
    End Class
End Namespace
