<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lays out the handheld with the setup script and runs the programs' code on a UI thread of its
''' own, answering each message box as a user would.
''' </summary>
Public Module Handheld
    Public ReadOnly TestFolder As String = Path.GetDirectoryName(GetType(Handheld).Assembly.Location)
    Public ReadOnly RootFolder As String = Path.GetFullPath(Path.Combine(TestFolder, "..", "..", "..", ".."))

    ''' <summary>
    ''' A fresh handheld: no settings files, no DataWedge running, no connection file.
    ''' </summary>
    Public Sub Reset()
        StopDataWedge()
        For Each sFile As String In {"/Application/WMSettings.xml", "/Application/DWSettings.xml", "/Windows/default_FenbeNex.rdp"}
            File.Delete(sFile)
        Next
        If Directory.Exists("/Application/DataWedge") Then Directory.Delete("/Application/DataWedge", True)
        If Directory.Exists("/Application/DataWedgeStoredConfig") Then Directory.Delete("/Application/DataWedgeStoredConfig", True)
        Dim oSetup As Process = Process.Start("bash", """" & RootFolder & "/stubs/setup-handheld.sh"" """ & TestFolder & """")
        oSetup.WaitForExit()
        Assert.Equal(0, oSetup.ExitCode)
    End Sub

    Public Function DataWedgeProcesses() As Process()
        Return Process.GetProcesses().Where(Function(o) CmdLine(o.Id).Contains("DataWedge.exe")).ToArray()
    End Function

    Public Sub StopDataWedge()
        For Each oProcess As Process In DataWedgeProcesses()
            oProcess.Kill()
            oProcess.WaitForExit()
        Next
    End Sub

    Private Function CmdLine(ByVal p_iId As Integer) As String
        Try
            Return File.ReadAllText("/proc/" & p_iId & "/cmdline")
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    <Runtime.InteropServices.DllImport("libc", EntryPoint:="dup")>
    Private Function Dup(ByVal p_iFd As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("libc", EntryPoint:="dup2")>
    Private Function Dup2(ByVal p_iFd As Integer, ByVal p_iFd2 As Integer) As Integer
    End Function

    ''' <summary>
    ''' Runs p_oAction with this process's standard output, which the programs that it starts
    ''' inherit, sent to a file; gives what was written once it holds p_sExpected (or after 15 s).
    ''' </summary>
    Public Function CaptureOutput(ByVal p_oAction As Action, ByVal p_sExpected As String) As String
        Dim sFile As String = Path.GetTempFileName()
        Dim sOutput As String = String.Empty
        Using oStream As New FileStream(sFile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            Dim iSaved As Integer = Dup(1)
            Dup2(CInt(oStream.SafeFileHandle.DangerousGetHandle()), 1)
            Try
                p_oAction()
                Dim oWatch As Stopwatch = Stopwatch.StartNew()
                Do
                    Using oReader As New StreamReader(New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                        sOutput = oReader.ReadToEnd()
                    End Using
                    If sOutput.Contains(p_sExpected) OrElse oWatch.ElapsedMilliseconds > 15000 Then Exit Do
                    Thread.Sleep(200)
                Loop
            Finally
                Dup2(iSaved, 1)
            End Try
        End Using
        File.Delete(sFile)
        Return sOutput
    End Function

    ''' <summary>
    ''' A value as Mono keeps it on disk for a registry key, such as "HKEY_LOCAL_MACHINE\Software\autoRDP".
    ''' </summary>
    Public Function RegistryValue(ByVal p_sKey As String, ByVal p_sName As String) As String
        Dim sPath As String = p_sKey.ToLower().Replace("\"c, "/"c).Replace("hkey_local_machine", "/etc/mono/registry/LocalMachine").Replace("hkey_current_user", Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "/.mono/registry/CurrentUser")
        Dim oValue As Xml.Linq.XElement = Xml.Linq.XDocument.Load(sPath & "/values.xml").Root.Elements("value").FirstOrDefault(Function(o) o.Attribute("name").Value = p_sName)
        Return If(oValue Is Nothing, Nothing, oValue.Value)
    End Function

    ''' <summary>
    ''' Writes a one-row "Settings" table, as the settings screens save it.
    ''' </summary>
    Public Sub WriteSettings(ByVal p_sFile As String, ByVal p_oValues As Dictionary(Of String, String))
        Dim oDS As New DataSet()
        oDS.Tables.Add("Settings")
        For Each sName As String In p_oValues.Keys
            oDS.Tables(0).Columns.Add(sName)
        Next
        oDS.Tables(0).Rows.Add(p_oValues.Values.ToArray())
        oDS.WriteXml(p_sFile)
    End Sub

    Public Function ReadSettings(ByVal p_sFile As String) As DataRow
        Dim oDS As New DataSet()
        oDS.ReadXml(p_sFile)
        Return oDS.Tables(0).Rows(0)
    End Function

    ''' <summary>
    ''' Runs p_oAction on a new UI thread. Each message box that shows is answered with the next of
    ''' p_sAnswers ("OK" once they run out); the texts of the message boxes are returned.
    ''' </summary>
    Public Function RunUi(ByVal p_oAction As Action, ByVal ParamArray p_sAnswers As String()) As List(Of String)
        Return RunUi(p_oAction, Nothing, Nothing, p_sAnswers)
    End Function

    ''' <summary>
    ''' Runs a screen's Main as the program does; once the form shows, p_oWhileOpen sees it and
    ''' the screen is closed with its Close button.
    ''' </summary>
    Public Function RunMain(ByVal p_oMain As Action, ByVal p_sFormName As String, ByVal p_oWhileOpen As Action(Of Form), ByVal ParamArray p_sAnswers As String()) As List(Of String)
        Return RunUi(p_oMain, p_sFormName, p_oWhileOpen, p_sAnswers)
    End Function

    Private Function RunUi(ByVal p_oAction As Action, ByVal p_sFormName As String, ByVal p_oWhileOpen As Action(Of Form), ByVal p_sAnswers As String()) As List(Of String)
        Dim oTexts As New List(Of String)
        Dim oAnswers As New Queue(Of String)(p_sAnswers)
        Dim oSeen As New HashSet(Of Form)
        Dim oError As Exception = Nothing
        Dim oThread As New Thread(
            Sub()
                Try
                    p_oAction()
                Catch ex As Exception
                    oError = ex
                End Try
            End Sub)
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.Start()
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Do Until oThread.Join(200)
            Assert.True(oWatch.ElapsedMilliseconds < 60000, "the UI thread did not end")
            Dim oForms As Form()
            Try
                oForms = Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
                Continue Do
            End Try
            For Each oForm As Form In oForms.Where(Function(o) o.Visible AndAlso o.IsHandleCreated AndAlso Not oSeen.Contains(o))
                If oForm.GetType().Name = "MessageBoxForm" Then
                    oSeen.Add(oForm)
                    oTexts.Add(CStr(GetMember(oForm, "msgbox_text")))
                    Dim sAnswer As String = If(oAnswers.Count > 0, oAnswers.Dequeue(), "OK")
                    Dim oButton As Button = DirectCast(GetMember(oForm, "buttons"), Button()).First(Function(o) o IsNot Nothing AndAlso o.Text = sAnswer)
                    oForm.BeginInvoke(New Action(AddressOf oButton.PerformClick))
                ElseIf oForm.Name = p_sFormName Then
                    oSeen.Add(oForm)
                    oForm.BeginInvoke(New Action(Sub()
                                                     p_oWhileOpen(oForm)
                                                     Click(oForm, "btnCancel")
                                                 End Sub))
                End If
            Next
        Loop
        If oError IsNot Nothing Then Throw New Exception("RunUi() unable to complete operation.", oError)
        Return oTexts
    End Function
    ''' <summary>
    ''' The text of each row of a screen's detail view, with "Focus" naming the focused row.
    ''' </summary>
    Public Function Rows(ByVal p_oForm As Form) As Dictionary(Of String, String)
        Dim oView As Resco.Controls.DetailView.DetailView = GetMember(p_oForm, "DetailView1")
        Dim oRows As Dictionary(Of String, String) = oView.Items.ToDictionary(Function(o) o.Name, Function(o) o.Text)
        oRows("Focus") = If(oView.Focused, oView.SelectedItem.Name, String.Empty)
        Return oRows
    End Function

    ''' <summary>
    ''' A field or property by name, Private and Friend ones included.
    ''' </summary>
    Public Function GetMember(ByVal p_oObject As Object, ByVal p_sName As String) As Object
        Const eFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim oType As Type = If(TypeOf p_oObject Is Type, DirectCast(p_oObject, Type), p_oObject.GetType())
        Dim oTarget As Object = If(TypeOf p_oObject Is Type, Nothing, p_oObject)
        Do While oType IsNot Nothing
            Dim oProperty As PropertyInfo = oType.GetProperty(p_sName, eFlags)
            If oProperty IsNot Nothing Then Return oProperty.GetValue(oTarget)
            Dim oField As FieldInfo = oType.GetField(p_sName, eFlags)
            If oField IsNot Nothing Then Return oField.GetValue(oTarget)
            oType = oType.BaseType
        Loop
        Throw New MissingMemberException(p_sName)
    End Function

    ''' <summary>
    ''' Sets a Private shared field, such as a module's.
    ''' </summary>
    Public Sub SetMember(ByVal p_oType As Type, ByVal p_sName As String, ByVal p_oValue As Object)
        p_oType.GetField(p_sName, BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, p_oValue)
    End Sub

    ''' <summary>
    ''' Calls a method by name, Private ones included.
    ''' </summary>
    Public Function CallMember(ByVal p_oObject As Object, ByVal p_sName As String, ByVal ParamArray p_oArgs As Object()) As Object
        Const eFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim oType As Type = If(TypeOf p_oObject Is Type, DirectCast(p_oObject, Type), p_oObject.GetType())
        Try
            Return oType.GetMethod(p_sName, eFlags).Invoke(If(TypeOf p_oObject Is Type, Nothing, p_oObject), p_oArgs)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' The control that shows a row of a detail view, to type into as a user would.
    ''' </summary>
    Public Function RowControl(ByVal p_oForm As Windows.Forms.Form, ByVal p_sName As String) As Windows.Forms.Control
        Return DirectCast(GetMember(p_oForm, "DetailView1"), Windows.Forms.Control).Controls(p_sName)
    End Function

    ''' <summary>
    ''' Sends a key released in a row, as the keyboard does.
    ''' </summary>
    Public Sub ReleaseKey(ByVal p_oForm As Windows.Forms.Form, ByVal p_sRow As String, ByVal p_eKey As Windows.Forms.Keys)
        CallMember(RowControl(p_oForm, p_sRow), "OnKeyUp", New Windows.Forms.KeyEventArgs(p_eKey))
    End Sub

    Public Sub Click(ByVal p_oForm As Windows.Forms.Form, ByVal p_sButton As String)
        DirectCast(GetMember(p_oForm, p_sButton), Windows.Forms.Button).PerformClick()
    End Sub
End Module

''' <summary>
''' Each test starts on a fresh handheld and leaves no DataWedge running.
''' </summary>
Public MustInherit Class HandheldTests
    Implements IDisposable

    Public Sub New()
        Handheld.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Handheld.StopDataWedge()
    End Sub
End Class
