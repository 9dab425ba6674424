Namespace log4net1
    ''' <summary>
    ''' The program's log, written through log4net as the config file's log4net section sets it up.
    ''' </summary>
    Public Class logger
        Private Shared ReadOnly writer As global.log4net.ILog = global.log4net.LogManager.GetLogger("BraviRia")

        Public Shared Sub Log(ByVal message As String, ByVal type As LogType)
            writer.Info(type.ToString() & " " & message)
        End Sub
    End Class
End Namespace
