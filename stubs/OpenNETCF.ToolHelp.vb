' Stand-in for OpenNETCF.ToolHelp, the handheld's process list. It reads this machine's processes
' from /proc. Under Mono a managed program runs as mono-sgen, so its entry is named after the .exe
' on its command line, which keeps the backslashes of a handheld path when it was started by one.
Namespace OpenNETCF.ToolHelp

    Public Class ProcessEntry
        Private m_iProcessID As Integer
        Private m_sExePath As String

        Private Sub New(ByVal p_iProcessID As Integer, ByVal p_sExePath As String)
            m_iProcessID = p_iProcessID
            m_sExePath = p_sExePath
        End Sub

        Friend ReadOnly Property ProcessID As Integer
            Get
                Return m_iProcessID
            End Get
        End Property

        ''' <summary>
        ''' The program's path as this machine can open it.
        ''' </summary>
        Friend ReadOnly Property ExePath As String
            Get
                Dim sPath As String = m_sExePath.Replace("\"c, "/"c)
                If Not sPath.StartsWith("/") Then sPath = "/proc/" & m_iProcessID & "/cwd/" & sPath
                Return sPath
            End Get
        End Property

        Public Shared Function GetProcesses() As ProcessEntry()
            Dim oEntries As New List(Of ProcessEntry)
            Dim iProcessID As Integer
            Dim sArgs As String()
            For Each sFolder As String In System.IO.Directory.GetDirectories("/proc")
                If Not Integer.TryParse(System.IO.Path.GetFileName(sFolder), iProcessID) Then Continue For
                Try
                    sArgs = System.IO.File.ReadAllText(sFolder & "/cmdline").Split(ChrW(0))
                Catch ex As System.IO.IOException
                    ' The process ended while the list was read.
                    Continue For
                Catch ex As UnauthorizedAccessException
                    Continue For
                End Try
                oEntries.Add(New ProcessEntry(iProcessID, FindExe(sArgs)))
            Next
            Return oEntries.ToArray()
        End Function

        Private Shared Function FindExe(ByVal p_sArgs As String()) As String
            If FileName(p_sArgs(0)).StartsWith("mono", StringComparison.OrdinalIgnoreCase) Then
                For Each sArg As String In p_sArgs
                    If sArg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then Return sArg
                Next
            End If
            Return p_sArgs(0)
        End Function

        Private Shared Function FileName(ByVal p_sPath As String) As String
            Return p_sPath.Substring(p_sPath.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
        End Function

        ''' <summary>
        ''' The file name of the program that the process runs, such as "DataWedge.exe".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return FileName(m_sExePath)
        End Function
    End Class

End Namespace
