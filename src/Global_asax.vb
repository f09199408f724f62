''' <summary>The host's settings for file work.</summary>
Public Class Global_asax
    ''' <summary>The file server that signature and image files are written to (setting MachineName).</summary>
    Public Shared ReadOnly Property MachineName As String
        Get
            Return System.Configuration.ConfigurationManager.AppSettings("MachineName")
        End Get
    End Property
End Class
