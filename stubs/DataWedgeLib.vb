' Stand-in for DataWedgeLib, the API of the handheld's scanner service. This is not the service:
' the service is the DataWedge.exe program, found in the process list while it runs.
Namespace DataWedgeLib

    Public Interface DataWedgeAPI
        ReadOnly Property status As Integer
        ReadOnly Property DWVersion As String
        Sub [Stop]()
    End Interface

    Public Class DataWedgeAPIClass
        Implements DataWedgeAPI

        Private Function FindDataWedge() As OpenNETCF.ToolHelp.ProcessEntry
            For Each oEntry As OpenNETCF.ToolHelp.ProcessEntry In OpenNETCF.ToolHelp.ProcessEntry.GetProcesses()
                If oEntry.ToString().ToUpper() = "DATAWEDGE.EXE" Then Return oEntry
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Non-zero while a DataWedge.exe process runs, 0 once none does.
        ''' </summary>
        Public ReadOnly Property status As Integer Implements DataWedgeAPI.status
            Get
                Return If(FindDataWedge() Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' The file version of the running DataWedge.exe, or empty while none runs.
        ''' </summary>
        Public ReadOnly Property DWVersion As String Implements DataWedgeAPI.DWVersion
            Get
                Dim oEntry As OpenNETCF.ToolHelp.ProcessEntry = FindDataWedge()
                If oEntry Is Nothing Then Return String.Empty
                Return FileVersionInfo.GetVersionInfo(oEntry.ExePath).FileVersion
            End Get
        End Property

        Public Sub [Stop]() Implements DataWedgeAPI.Stop
            Dim oEntry As OpenNETCF.ToolHelp.ProcessEntry = FindDataWedge()
            Try
                If oEntry IsNot Nothing Then Process.GetProcessById(oEntry.ProcessID).Kill()
            Catch ex As Exception
                Throw New Exception("Stop() unable to complete operation.", ex)
            End Try
        End Sub
    End Class

End Namespace
