Imports System
Imports System.Security.Cryptography
Namespace My
Partial Friend Class MyApplication

    ''' <summary>
    ''' Runs once when the application shuts down, writing a closing entry to the log.
    ''' </summary>
    Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        Call log4net1.logger.Log("BraviRia Closed", LogType.Sync)
    End Sub

End Class
End Namespace
