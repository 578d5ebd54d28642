Namespace eBook
''' <summary>
''' Runs the action a button configuration describes: it starts an external program, opens a MINETRA
''' element through CLS_eBookElement, or calls an option in an external assembly. It also opens the
''' process options form for a selected record.
''' </summary>
Public Class CLS_Process

#Region "Methods"

    ''' <summary>
    ''' Branches on ProcessInfo.ProcessType and, for MINETRA elements, on MinetraOptionType. Every
    ''' exception, including those rethrown by PerformDllProcess, is caught here and shown in a
    ''' message box, so callers only see True when the selected action finished without throwing and
    ''' False otherwise.
    ''' </summary>
    Public Function ExecuteProcess(ProcessInfo As CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo, ParameterValues As Collections.Hashtable) As Boolean

        Try

            ' A Nothing ProcessInfo is turned into an exception so it takes the same message-box
            ' path and returns False.
            If ProcessInfo IsNot Nothing Then

                ' A ProcessType that matches none of the three cases does nothing and still
                ' returns True.
                Select Case ProcessInfo.ProcessType

                    Case CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process

                        Dim FullPath As String, execProcess As Process
                        Dim sStartInfo As ProcessStartInfo
                        ' ExeParameters must not be Nothing; a NullReferenceException here ends up
                        ' in the catch block and the method returns False.
                        Dim sParameters As String = ProcessInfo.ExeParameters.Trim()

                        ' &USR is replaced before &PASS, and both are replaced wherever they
                        ' appear in the text, not only as whole tokens.
                        sParameters = sParameters.Replace("&USR", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
                        sParameters = sParameters.Replace("&PASS", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password)

                        If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                            ' Each space-separated token that is a key of ParameterValues is
                            ' replaced by its trimmed value everywhere in the string. For example,
                            ' "&USR &PASS @ID" with {"@ID": 42} becomes "login password 42".
                            ' Because String.Replace works on substrings, a key that is also part
                            ' of another token changes that token too.
                            For Each sPar As String In sParameters.Split(" ")

                                If Not String.IsNullOrEmpty(sPar) AndAlso ParameterValues.ContainsKey(sPar) Then
                                    sParameters = sParameters.Replace(sPar, ParameterValues.Item(sPar).ToString().Trim())
                                End If

                            Next

                        End If

                        ' When the caller passes &SESSIONID, the command line built above is
                        ' discarded and rebuilt in a fixed shape, and the parameters travel
                        ' through session variables instead.
                        If ParameterValues IsNot Nothing AndAlso ParameterValues.ContainsKey("&SESSIONID") Then
                            ' Implicit conversion to Integer; a value that is not numeric throws
                            ' an InvalidCastException and the method returns False.
                            Dim SessId As Integer = ParameterValues.Item("&SESSIONID")
                            ' The session object is bound to the caller's session id rather than
                            ' one obtained from getSessionId, so the launched program can read
                            ' these values under that id.
                            Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS(SessId)

                            If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                For i = 0 To ParameterValues.Count - 1
                                    ' Every entry, including &SESSIONID itself, is stored under
                                    ' its key prefixed with "EXE.", for example "EXE.@ID".
                                    SESSVARS.putVar(String.Format("{0}{1}", "EXE.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                Next

                            End If

                            Dim arParameters() As String = ProcessInfo.ExeParameters.Split(" ")
                            ' Uses the third space-separated token of the original ExeParameters,
                            ' so that setting needs at least three tokens; otherwise the index is
                            ' out of range and the method returns False. Example result: "login
                            ' password TOKEN3 17" for session 17.
                            sParameters = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login & " " & LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password & " " & arParameters(2).Trim() & " " & SessId
                        End If

                        ' A path with no backslash is treated as relative to the application's
                        ' startup folder, so "tool.exe" becomes StartupPath\tool.exe. A path that
                        ' contains one is used unchanged.
                        If ProcessInfo.ExeFullPath.Contains("\") Then
                            FullPath = ProcessInfo.ExeFullPath
                        Else
                            FullPath = Application.StartupPath & "\" & ProcessInfo.ExeFullPath
                        End If

                        sStartInfo = New ProcessStartInfo(FullPath, sParameters)

                        ' The child inherits this application's current directory, not the folder
                        ' that holds the executable.
                        sStartInfo.WorkingDirectory = System.Environment.CurrentDirectory

                        execProcess = New Process

                        execProcess.StartInfo = sStartInfo

                        execProcess.Start()

                        ' Blocks the calling (UI) thread until the external program exits. The
                        ' exit code is not read, so reaching here counts as success.
                        execProcess.WaitForExit()

                        execProcess.Dispose()

                    Case CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Minetra

                        ' One instance serves whichever MINETRA element type is selected below.
                        Dim eBookElement As New CLS_eBookElement

                        Select Case ProcessInfo.MinetraOptionType

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Subset

                                Dim SessionId As Integer = 0
                                ' Created without an id, so getSessionId supplies the session that
                                ' the element is then run under.
                                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS
                                SessionId = SESSVARS.getSessionId()

                                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                    For i = 0 To ParameterValues.Count - 1
                                        ' Parameters are stored as "SUBSET.key". The format
                                        ' inserts the dot itself, giving the same shape as the
                                        ' other prefixes.
                                        SESSVARS.putVar(String.Format("{0}.{1}", "SUBSET", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                    Next

                                End If

                                ' The element reads its inputs from the session variables written
                                ' above, through SessionId.
                                eBookElement.ExecuteSubSet(ProcessInfo.OptionTypeId, SessionId, False)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Report

                                Dim SessionId As Integer = 0
                                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS
                                SessionId = SESSVARS.getSessionId()

                                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                    For i = 0 To ParameterValues.Count - 1
                                        ' Report parameters go into the session under the
                                        ' "REPORTE." prefix before ExecuteReport runs with the
                                        ' same SessionId.
                                        SESSVARS.putVar(String.Format("{0}{1}", "REPORTE.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                    Next

                                End If

                                Dim strParams As String
                                Dim DivideParams() As String
                                Dim ArrDivideParams() As String

                                strParams = ProcessInfo.MinetraParameters.Trim()

                                ' &USRNAME must be replaced before &USR. Otherwise the &USR
                                ' replacement would consume the start of &USRNAME and leave
                                ' "loginNAME".
                                strParams = strParams.Replace("&USRNAME", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Nombre)
                                strParams = strParams.Replace("&USR", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
                                strParams = strParams.Replace("&PASS", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password)

                                DivideParams = strParams.Trim().Split(";")

                                For XX As Integer = 0 To DivideParams.Length - 1
                                    ArrDivideParams = Nothing
                                    ArrDivideParams = DivideParams(XX).Trim().Split("=")

                                    If ArrDivideParams IsNot Nothing AndAlso ArrDivideParams.Count > 0 Then

                                        For Each varx As String In ArrDivideParams

                                            If Not String.IsNullOrEmpty(varx) AndAlso ParameterValues IsNot Nothing AndAlso ParameterValues.ContainsKey(varx) Then
                                                strParams = strParams.Replace(varx, ParameterValues.Item(varx).ToString().Trim())
                                                varx.Replace(varx, ParameterValues.Item(varx).ToString().Trim())
                                            End If

                                        Next

                                    End If
                                Next

                                eBookElement.ExecuteReport(ProcessInfo.OptionTypeId, SessionId)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Book

                                ' ParameterValues is passed through as is, possibly Nothing, and
                                ' is not copied into session variables.
                                eBookElement.ExecuteBook(ProcessInfo.OptionTypeId, ParameterValues)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Grid

                                eBookElement.ExecuteView(ProcessInfo.OptionTypeId, ParameterValues)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Cubo

                                ' A cube receives only its option id; ParameterValues is not used.
                                eBookElement.ExecuteCube(ProcessInfo.OptionTypeId)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Integrador

                                Dim folioIntegrador As Integer = 0

                                If ParameterValues IsNot Nothing Then
                                    ' Each entry overwrites folioIntegrador, so only the last key
                                    ' in Hashtable enumeration order counts. With one entry that
                                    ' entry's value is used; with none the folio stays 0.
                                    For Each Str_Row As String In ParameterValues.Keys
                                        ' Implicit Integer conversion; a value that is not numeric
                                        ' throws and the method returns False.
                                        folioIntegrador = ParameterValues.Item(Str_Row)
                                    Next
                                End If
                                eBookElement.ExecuteIntegrador(ProcessInfo.OptionTypeId, folioIntegrador)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Procedure

                                Dim SessionId As Integer = 0
                                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS
                                SessionId = SESSVARS.getSessionId()

                                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                    For i = 0 To ParameterValues.Count - 1
                                        ' Procedure parameters are stored in the session with the
                                        ' "PROC." prefix under the session id passed to
                                        ' ExecuteProcedure.
                                        SESSVARS.putVar(String.Format("{0}{1}", "PROC.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                    Next

                                End If

                                Dim SParameters As String
                                Dim divideParams() As String
                                Dim arrdivideParamas() As String

                                SParameters = String.Format("{0}", ProcessInfo.MinetraParameters)

                                SParameters = SParameters.Replace("&USR", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
                                SParameters = SParameters.Replace("&PASS", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password)

                                divideParams = SParameters.Trim().Split(";")

                                For XX As Integer = 0 To divideParams.Length - 1

                                    arrdivideParamas = Nothing
                                    arrdivideParamas = divideParams(XX).Trim().Split("=")

                                    If arrdivideParamas IsNot Nothing AndAlso arrdivideParamas.Count > 0 Then

                                        For Each varx As String In arrdivideParamas

                                            If Not String.IsNullOrEmpty(varx) AndAlso ParameterValues IsNot Nothing AndAlso ParameterValues.ContainsKey(varx) Then

                                                SParameters = SParameters.Replace(varx, ParameterValues.Item(varx).ToString().Trim())
                                                varx.Replace(varx, ParameterValues.Item(varx).ToString().Trim())

                                            End If

                                        Next

                                    End If

                                Next

                                eBookElement.ExecuteProcedure(ProcessInfo.OptionTypeId, SessionId)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.TaskList

                                Dim SessionId As Integer = 0
                                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS
                                SessionId = SESSVARS.getSessionId()

                                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                    For i = 0 To ParameterValues.Count - 1
                                        ' Task list parameters are stored with the "LISTA." prefix
                                        ' for the session passed to ExecuteTaskList.
                                        SESSVARS.putVar(String.Format("{0}{1}", "LISTA.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                    Next

                                End If

                                Dim SParameters As String
                                Dim divideParams() As String
                                Dim arrdivideParamas() As String

                                SParameters = String.Format("{0}", ProcessInfo.MinetraParameters)

                                SParameters = SParameters.Replace("&USR", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
                                SParameters = SParameters.Replace("&PASS", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password)

                                divideParams = SParameters.Trim().Split(";")

                                For XX As Integer = 0 To divideParams.Length - 1

                                    arrdivideParamas = Nothing
                                    arrdivideParamas = divideParams(XX).Trim().Split("=")

                                    If arrdivideParamas IsNot Nothing AndAlso arrdivideParamas.Count > 0 Then

                                        For Each varx As String In arrdivideParamas

                                            If Not String.IsNullOrEmpty(varx) AndAlso ParameterValues IsNot Nothing AndAlso ParameterValues.ContainsKey(varx) Then

                                                SParameters = SParameters.Replace(varx, ParameterValues.Item(varx).ToString().Trim())
                                                varx.Replace(varx, ParameterValues.Item(varx).ToString().Trim())

                                            End If

                                        Next

                                    End If

                                Next

                                eBookElement.ExecuteTaskList(ProcessInfo.OptionTypeId, SessionId)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Dashboard

                                Dim SessionId As Integer = 0
                                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS
                                SessionId = SESSVARS.getSessionId()

                                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                                    For i = 0 To ParameterValues.Count - 1
                                        ' Dashboard parameters are stored with the "DASHBOARD."
                                        ' prefix before the dashboard opens under that session.
                                        SESSVARS.putVar(String.Format("{0}{1}", "DASHBOARD.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                                    Next

                                End If

                                eBookElement.ExecuteDashboard(ProcessInfo.OptionTypeId, SessionId)

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Integrador2

                                Dim idRegistro As Integer = 0
                                Dim flagHasRowId As Boolean = False

                                If ParameterValues IsNot Nothing Then
                                    For Each Str_Row As String In ParameterValues.Keys

                                        ' The key match ignores case and surrounding spaces, so "
                                        ' id_registro " also counts.
                                        If Str_Row.Trim().ToUpper() = "ID_REGISTRO" Then

                                            Try
                                                ' The flag is set before the conversion. If the
                                                ' value cannot be converted, the error is swallowed,
                                                ' idRegistro stays 0, and the check below then
                                                ' throws "El registro con el folio [0] no es
                                                ' válido."
                                                flagHasRowId = True
                                                idRegistro = ParameterValues.Item(Str_Row)

                                            Catch ex As Exception

                                            End Try

                                        End If
                                    Next
                                End If

                                If flagHasRowId Then

                                    ' A row id that is present must be positive; 0 or a negative
                                    ' value aborts the call.
                                    If idRegistro <= 0 Then
                                        Throw New Exception(String.Format("El registro con el folio [{0}] no es válido.", idRegistro))
                                    End If

                                    eBookElement.ExecuteIntegrador2(ProcessInfo.OptionTypeId, idRegistro)

                                Else
                                    ' Without an ID_REGISTRO key, the overload without a row id is
                                    ' used.
                                    eBookElement.ExecuteIntegrador2(ProcessInfo.OptionTypeId)
                                End If

                            Case CoreFoundation.Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Scheduler

                                ' The scheduler receives the raw parameter table, as Book and Grid
                                ' do.
                                eBookElement.ExecuteCtrlCalendario(ProcessInfo.OptionTypeId, ParameterValues)

                        End Select

                    Case CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.ExternalProcess

                        ' Exceptions from PerformDllProcess arrive prefixed with
                        ' "PerformDllProcess:" and are shown as "ExecuteProcess:
                        ' PerformDllProcess: ...".
                        PerformDllProcess(ProcessInfo, ParameterValues)

                End Select

            Else
                Throw New Exception("No se ha recibido una referencia de un objeto entidad proceso.")
            End If

            ' Reached only when no branch threw, including when the Select matched nothing.
            Return True

        Catch ex As Exception
            MessageBox.Show(String.Format("ExecuteProcess: {0}", ex.Message))
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Opens xEBC750010 for one configuration record identified by program, section and ElementId,
    ''' either as an MDI child or as a modal dialog.
    ''' </summary>
    Public Sub OpenOptionProcesses(ProgramName As String, SectionName As String, ElementId As Integer, ParentForm As Form, MdiContainer As Form, ShowGeneralInfoGroup As Boolean)

        ' Only ProgramName, ProgramSectionName and IdConfiguracion are filled in; the form
        ' receives this partial info object.
        Dim myProcessInfo As New CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo

        myProcessInfo.ProgramName = ProgramName
        myProcessInfo.ProgramSectionName = SectionName
        myProcessInfo.IdConfiguracion = ElementId

        Try

            ' An ElementId of 0 or less means no record was selected, so only a notice is shown.
            If ElementId > 0 Then

                Dim oForm As New Forms.xEBC750010
                oForm.ProcessInfo = myProcessInfo
                oForm.ShowGeneralInfoGroup = ShowGeneralInfoGroup

                ' An MDI child returns immediately and stays open, so it is not disposed here.
                If MdiContainer IsNot Nothing Then
                    oForm.MdiParent = MdiContainer
                    oForm.Show()
                Else
                    ' ShowDialog blocks until the dialog closes, so disposing right after is safe
                    ' for the modal case.
                    oForm.ShowDialog(ParentForm)
                    oForm.Dispose()
                End If

                oForm = Nothing

            Else
                MessageBox.Show("No ha seleccionado ningún registro.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("OpenOptionProcesses: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same parameter string as the Process branch of ExecuteProcess, finds or loads the
    ''' assembly named by ExeFullPath, calls its option, and turns the response into an exception
    ''' when it signals failure.
    ''' </summary>
    Public Sub PerformDllProcess(ProcessInfo As CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo, ParameterValues As Collections.Hashtable)

        Try

            Dim sParameters As String = ProcessInfo.ExeParameters.Trim()

            sParameters = sParameters.Replace("&USR", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)
            sParameters = sParameters.Replace("&PASS", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password)

            If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                For Each sPar As String In sParameters.Split(" ")

                    If Not String.IsNullOrEmpty(sPar) AndAlso ParameterValues.ContainsKey(sPar) Then
                        sParameters = sParameters.Replace(sPar, ParameterValues.Item(sPar).ToString().Trim())
                    End If

                Next

            End If

            ' Same override as in ExecuteProcess. Here the session variables use the "DLL."
            ' prefix, and the string becomes "login password TOKEN3 sessionId", which again needs
            ' three tokens in ExeParameters.
            If ParameterValues IsNot Nothing AndAlso ParameterValues.ContainsKey("&SESSIONID") Then
                Dim SessId As Integer = ParameterValues.Item("&SESSIONID")
                Dim SESSVARS As New LORVAVEX.MINETRA.CoreFoundation.eBook.CLS_SESS_VARS(SessId)

                If ParameterValues IsNot Nothing AndAlso ParameterValues.Count > 0 Then

                    For i = 0 To ParameterValues.Count - 1
                        SESSVARS.putVar(String.Format("{0}{1}", "DLL.", ParameterValues.Keys(i)), ParameterValues.Item(ParameterValues.Keys(i)))
                    Next

                End If

                Dim arParameters() As String = ProcessInfo.ExeParameters.Split(" ")
                sParameters = String.Format("{0} {1} {2} {3}", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login, LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password, arParameters(2).Trim(), SessId)
            End If

            ' Loaded assemblies are cached in the shared ExternalAssemblies list and matched by
            ' file name only, ignoring case. A second call with the same file name reuses the
            ' first load even if the folder differs.
            Dim fName As String = IO.Path.GetFileName(ProcessInfo.ExeFullPath)
            Dim im As PROCNASA.BusinessLayer.CLS_AssemblyManager = MINETRA.WinForms.Common.ModAssemblies.ExternalAssemblies.Find(Function(x) x.AssemblyIsLoaded AndAlso (x.AssemblyFileInfo.Name.Equals(fName, StringComparison.OrdinalIgnoreCase)))

            If im Is Nothing Then

                Try

                    ' The manager is added to the shared list only after LoadAssembly succeeds. On
                    ' failure it is unloaded and the error propagates, so the list never holds a
                    ' failed load.
                    im = New PROCNASA.BusinessLayer.CLS_AssemblyManager

                    im.LoadAssembly(ProcessInfo.ExeFullPath)
                    MINETRA.WinForms.Common.ModAssemblies.ExternalAssemblies.Add(im)
                Catch ex As Exception
                    im.UnloadAssembly()
                    Throw ex
                End Try

            End If

            ' The result type decides success. Nothing, a blank string, True, an OK response or
            ' numeric 0 count as success; anything else throws.
            Dim response As Object = im.ExecuteOption(String.Empty, sParameters)

            If response IsNot Nothing Then

                Dim itp As Type = response.GetType

                ' String is tested before IsNumeric, so a returned "0" is non-blank and is thrown
                ' as the message "0" rather than read as success.
                If itp = GetType(String) Then

                    If Not String.IsNullOrWhiteSpace(response) Then
                        Throw New Exception(response.ToString.Trim)
                    End If

                ElseIf itp = GetType(Boolean) Then

                    If Not response Then
                        Throw New Exception("El proceso no se ejecutó correctamente.")
                    End If

                ElseIf itp.FullName = GetType(PROCNASA.BusinessLayer.CLS_ServerZeroClient.Response).FullName Then

                    ' The type is matched by FullName, so a Response from another loaded copy of
                    ' the type is accepted. A JSON round trip converts it into this assembly's
                    ' Response type before OK is read.
                    Dim myResponse = CType(PROCNASA.BusinessLayer.CLS_Json.DeserializeObject(PROCNASA.BusinessLayer.CLS_Json.SerializeObject(response), GetType(PROCNASA.BusinessLayer.CLS_ServerZeroClient.Response)), PROCNASA.BusinessLayer.CLS_ServerZeroClient.Response)

                    If Not myResponse.OK Then

                        If String.IsNullOrWhiteSpace(myResponse.Description) Then
                            Throw New Exception("Error desconocido.")
                        Else
                            Throw New Exception(myResponse.Description.Trim)
                        End If

                    End If

                ElseIf IsNumeric(response) Then

                    ' Any numeric non-zero result, for example 3, throws with that code in the
                    ' message.
                    If response <> 0 Then
                        Throw New Exception(String.Format("El proceso no se ejecutó correctamente. código de error: {0}", response))
                    End If

                Else
                    ' A type not covered above is treated as failure, with its ToString text in
                    ' the message.
                    Throw New Exception(String.Format("Respuesta desconocida: {0}", response.ToString))
                End If

            End If

        Catch ex As Exception
            ' Wraps every failure with the "PerformDllProcess:" prefix and keeps only the message,
            ' so the caller gets one flat exception text.
            Throw New Exception(String.Format("PerformDllProcess: {0}", ex.Message))
        End Try

    End Sub

#End Region

End Class
End Namespace
