' Stand-in for the handheld's own programs (DataWedge.exe, autoRDP.exe, wpctsc.exe, wceload.exe,
' ctlpnl.exe): the setup script copies it under each name. It prints its file name and its
' arguments and ends; as DataWedge.exe it keeps running, as the scanner service does, until stopped.
Module StandIn
    Sub Main(ByVal p_sArgs As String())
        Dim sName As String = System.IO.Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Console.WriteLine(sName & " " & String.Join(" ", p_sArgs))
        If sName.ToUpper() = "DATAWEDGE.EXE" Then System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
