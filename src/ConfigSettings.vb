Imports System.Configuration

''' <summary>The appSettings of BraviRia.exe.config.</summary>
Public Class ConfigSettings
    ''' <summary>The value of the key, Nothing when the key is absent.</summary>
    Public Shared Function ReadSetting(ByVal key As String) As String
        Return ConfigurationManager.AppSettings(key)
    End Function
End Class
