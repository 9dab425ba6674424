Imports System.Diagnostics
Public Class MemoryManagement

    ''' <summary>
    ''' Windows API call that sets the minimum and maximum working-set sizes of the given process.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, ByVal minimumWorkingSetSize As Integer, ByVal maximumWorkingSetSize As Integer) As Integer

    ''' <summary>
    ''' Forces a full garbage collection, then trims the process working set when running on
    ''' NT-family Windows.
    ''' </summary>
    Public Shared Sub FlushMemory()
        GC.Collect()
        ' Finalizers run before the trim, so memory they free is released first.
        GC.WaitForPendingFinalizers()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            ' Passing -1 for both sizes asks Windows to remove as many pages as it can from the
            ' working set.
            SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
        End If
    End Sub
End Class
