Imports ClosedXML.Excel
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.DORVOVIK.BusinessLayer
Imports LORVAVEX.MINETRA.WinForms.eBook
Imports LORVAVEX.MINETRA.WinForms.eBook.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Complemento externo de prueba: este mismo ensamblado, cargado por CLS_AssemblyManager.
Public Class Complemento
    ''' <summary>
    ''' Shared so a test can read what the last ExecuteOption call received after the framework
    ''' loaded and invoked this class.
    ''' </summary>
    Public Shared Recibido As String

    Public Function ExecuteOption(Opcion As String, Parametros As String) As Object
        Recibido = Parametros
        ' The third space-separated word picks the reply. For "ana secreta RESP 12" the word is
        ' RESP, which returns True. Input with fewer than three words throws, and an unlisted word
        ' falls through to a plain Object.
        Select Case Parametros.Split(" "c)(2)
            Case "vacio" : Return " "
            Case "si", "RESP" : Return True
            Case "no" : Return False
            Case "ok" : Return New CLS_ServerZeroClient.Response With {.OK = True}
            Case "ko" : Return New CLS_ServerZeroClient.Response With {.Description = " Sin saldo "}
            Case "cero" : Return 0
            Case "siete" : Return 7
            Case "texto" : Return "Falta el RFC"
        End Select
        Return New Object
    End Function
End Class

Public Class WinFormsTests
    Const Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T004;User ID=sa;Password=minetra;"
    ''' <summary>
    ''' Each test instance creates its own uniquely named temporary folder, so files written by
    ''' different tests cannot collide.
    ''' </summary>
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "t004-" & Guid.NewGuid.ToString("N"))).FullName
    ''' <summary>
    ''' Each callback event is recorded as step plus value, e.g. "OPENEXCEL" followed by the file
    ''' path.
    ''' </summary>
    Private ReadOnly Pasos As New List(Of String)
    Private ReadOnly CallBack As New CLS_BackgroundCallBack

    Public Sub New()
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.SystemConnectionString = Cs}
        ' These credentials are what &USR and &PASS are expected to expand to in the process and
        ' assembly tests.
        [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "ana", .Password = "secreta"}
        AddHandler CallBack.EventFired, Sub(Info) Pasos.Add(Info.StepCustom & Info.StrValue)
        ' Closes windows left by earlier tests, so PrimeraCelda and
        ' Assert.Empty(Application.OpenForms) see only this test's forms.
        For Each Ventana In Application.OpenForms.OfType(Of Form).ToList
            Ventana.Close()
        Next
    End Sub

    ' Cierra el MessageBox que muestre la acción y regresa su texto.
    Private Function Mensaje(Accion As Action) As String
        Dim Texto As String = Nothing
        ' A Windows Forms timer ticks only while messages are pumped, which happens during the
        ' modal MessageBox loop inside Accion; that is when the box gets found and closed.
        Dim Reloj As New Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   Dim Caja = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(F) F.GetType.Name = "MessageBoxForm")
                                   If Caja Is Nothing Then Return
                                   ' Relies on a form type named MessageBoxForm that has a private
                                   ' msgbox_text field. If no box ever appears, Texto stays
                                   ' Nothing.
                                   Texto = Caja.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Caja)
                                   Caja.Close()
                               End Sub
        Reloj.Start()
        Accion()
        ' Disposing stops the timer, so it cannot close a message box shown by a later test.
        Reloj.Dispose()
        Return Texto
    End Function

    Private Function Renglon(Hoja As IXLWorksheet, Fila As Integer) As String
        ' Joins the first six cells of a row with "|", using empty strings for blank cells. For
        ' example, "|Compras||Ventas||" means B holds Compras and D holds Ventas.
        Return String.Join("|", Enumerable.Range(1, 6).Select(Function(Columna) Hoja.Cell(Fila, Columna).GetString))
    End Function

    Private Function PrimeraCelda() As String
        ' Single requires exactly one grid across all open forms. The first cell of its first row
        ' is returned as text.
        Return Application.OpenForms.OfType(Of Form).SelectMany(Function(F) F.Controls.OfType(Of DataGridView)).Single.Rows(0).Cells(0).Value.ToString
    End Function

    <Fact> Sub ExportaElMenuConLosPermisosDeTodosLosUsuarios()
        Dim Archivo = Path.Combine(Dir, "permisos.xlsx")
        Assert.True(New CLS_UserPermitions().Exportacion_Modulos_Opciones_Usuarios(CallBack, Archivo))
        ' The expected order is: loading shown, loading hidden, then Excel opened with the file
        ' path appended.
        Assert.Equal({"SHOWLOADING", "HIDELOADING", "OPENEXCEL" & Archivo}, Pasos)
        Using Libro As New XLWorkbook(Archivo)
            Dim Hoja = Libro.Worksheet("Permisos de Menu")
            ' Row 1 carries module names above their first option column, row 2 the option names,
            ' and then one row per user marked X where permitted. An empty row 5 means there are
            ' no further users.
            Assert.Equal("|Compras||Ventas||", Renglon(Hoja, 1))
            Assert.Equal("Usuarios/Menús|Proveedores|Órdenes|Facturas|Notas de crédito|Clientes", Renglon(Hoja, 2))
            Assert.Equal("Ana Beltrán|||X||X", Renglon(Hoja, 3))
            Assert.Equal("Juan Pérez|X|X|||", Renglon(Hoja, 4))
            Assert.Equal("|||||", Renglon(Hoja, 5))
        End Using
    End Sub

    <Fact> Sub ExportaLasOpcionesDeUnMenuProfundo()
        ' Módulo 20 (el último) con una hoja en el sexto nivel, bajo un nodo del quinto nivel con hijos.
        [GLOBAL].CONFIG.SystemConnectionString = Cs.Replace("T004", "T004M")
        ' Clearing ids from 20 up lets the inserts below run again without duplicates.
        SqlHelper.ExecuteNonQuery("DELETE FROM dbMENU WHERE ID >= 20", [GLOBAL].CONFIG.SystemConnectionString, 30)
        ' Builds a chain. Level 0 is id 20 (Almacén) with parent 0, and level n is id 20+n with
        ' parent 19+n. So Conteo5, id 25, sits six levels deep under id 24.
        For Nivel = 0 To 5
            SqlHelper.ExecuteNonQuery("INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (@Id, @Padre, @Opcion, 'ALM')", [GLOBAL].CONFIG.SystemConnectionString, 30,
                New SqlParameter("@Id", 20 + Nivel), New SqlParameter("@Padre", If(Nivel = 0, 0, 19 + Nivel)), New SqlParameter("@Opcion", If(Nivel = 0, "Almacén", "Conteo" & Nivel)))
        Next
        Dim Archivo = Path.Combine(Dir, "profundo.xlsx")
        Assert.True(New CLS_UserPermitions().Exportacion_Modulos_Opciones_Usuarios(CallBack, Archivo))
        Using Libro As New XLWorkbook(Archivo)
            ' The new module sorts ahead of Compras, and only the deepest leaf, Conteo5, becomes
            ' an option column.
            Assert.Equal("|Almacén|Compras||Ventas|", Renglon(Libro.Worksheet(1), 1))
            Assert.Equal("Usuarios/Menús|Conteo5|Proveedores|Órdenes|Facturas|Notas de crédito", Renglon(Libro.Worksheet(1), 2))
        End Using
    End Sub

    <Fact> Sub ExportaUnSoloUsuario()
        Dim Archivo = Path.Combine(Dir, "jpr.xlsx")
        ' Filtering by JPR leaves Juan Pérez's row at 3 and row 4 empty.
        Assert.True(New CLS_UserPermitions().Exportacion_Modulos_Opciones_Usuarios(CallBack, Archivo, "JPR"))
        Using Libro As New XLWorkbook(Archivo)
            Assert.Equal("Juan Pérez|X|X|||", Renglon(Libro.Worksheet(1), 3))
            Assert.Equal("|||||", Renglon(Libro.Worksheet(1), 4))
        End Using
    End Sub

    <Fact> Sub ExportaUnUsuarioQueNoExisteAvisaElError()
        Dim Resultado As Boolean = True
        ' The failure appears as a message box and a False result, not as an exception.
        Dim Texto = Mensaje(Sub() Resultado = New CLS_UserPermitions().Exportacion_Modulos_Opciones_Usuarios(CallBack, Path.Combine(Dir, "zzz.xlsx"), "ZZZ"))
        Assert.False(Resultado)
        Assert.Equal("Error al crear el archivo Excel: CLS_USUARIO.GetUsuaurioByIniciales_: El usuario [ZZZ] no existe.", Texto)
        ' No OPENEXCEL step is recorded when the export fails.
        Assert.Equal({"SHOWLOADING", "HIDELOADING"}, Pasos)
    End Sub

    <Fact> Sub ProcessEjecutaElProgramaConSusParametros()
        Dim Programa = Path.Combine(Dir, "eco.sh"), Salida = Path.Combine(Dir, "salida.txt")
        ' The shell script writes its arguments to salida.txt, so the test reads exactly what the
        ' process received.
        File.WriteAllText(Programa, "#!/bin/sh" & vbLf & "echo ""$@"" > " & Salida & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & Programa).WaitForExit()
        ' The path is given with backslashes. On the first run the expected output is login,
        ' password and 42, meaning FOLIO was replaced by its table value.
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.Process, .ExeFullPath = Programa.Replace("/", "\"), .ExeParameters = "&USR &PASS FOLIO"}
        Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"FOLIO", 42}})
        Assert.Equal("ana secreta 42", File.ReadAllText(Salida).Trim)
        Dim SessionId = New CLS_SESS_VARS().getSessionId()
        ' When &SESSIONID is passed, the expected output keeps FOLIO literal and appends the
        ' session id. The value is then expected in dbSESS_VARS under EXE.FOLIO for that session.
        Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"FOLIO", 42}, {"&SESSIONID", SessionId}})
        Assert.Equal("ana secreta FOLIO " & SessionId, File.ReadAllText(Salida).Trim)
        Assert.Equal("42", SqlHelper.ExecuteScalar("SELECT Valor FROM dbSESS_VARS WHERE SessionId = @Id AND Nombre = 'EXE.FOLIO'", Cs, New SqlParameter("@Id", SessionId)))
    End Sub

    <Theory>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Subset, 1, "CLAVE", "VTA-01", "SUBSET.CLAVE")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Report, 1, "CLAVE", "VTA-01", "REPORTE.CLAVE")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.TaskList, 1, "CLAVE", "VTA-01", "LISTA.CLAVE")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Dashboard, 1, "CLAVE", "VTA-01", "DASHBOARD.CLAVE")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Book, 3, "CLAVE", "VTA-01", "2")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Grid, 3, "CLAVE", "VTA-02", "5")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Scheduler, 3, "CLAVE", "COM-01", "7")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Cubo, 4, "CLAVE", "", "1")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Integrador, 2, "FOLIO", 4, "4")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Integrador2, 2, "ID_REGISTRO", 8, "8")>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Integrador2, 2, "FOLIO", 8, "1")>
    Sub MinetraAbreElElemento(Tipo As CLS_OptionTypeInfo.eMinetraElement, Elemento As Integer, Clave As String, Valor As Object, Esperado As String)
        ' Each data row gives an element type, an element id, one parameter key and value, and the
        ' first grid cell the opened window must show.
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.Minetra, .MinetraOptionType = Tipo, .OptionTypeId = Elemento, .MinetraParameters = ""}
        Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{Clave, Valor}})
        Assert.Equal(Esperado, PrimeraCelda())
    End Sub

    <Fact> Sub ProcedureEjecutaSuSentencia()
        Dim Clave = "K" & Guid.NewGuid.ToString("N")
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.Minetra, .MinetraOptionType = CLS_OptionTypeInfo.eMinetraElement.Procedure, .OptionTypeId = 5}
        Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{Clave, "x"}})
        ' A GUID key keeps rows from repeated runs apart. The procedure is expected to leave
        ' PROCESADO under "PROC." plus that key.
        Assert.Equal("PROCESADO", SqlHelper.ExecuteScalar("SELECT Valor FROM dbSESS_VARS WHERE Nombre = @Nombre", Cs, New SqlParameter("@Nombre", "PROC." & Clave)))
    End Sub

    <Fact> Sub Integrador2RechazaUnFolioNoValido()
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.Minetra, .MinetraOptionType = CLS_OptionTypeInfo.eMinetraElement.Integrador2, .OptionTypeId = 2}
        Dim Resultado As Boolean = True
        ' ID_REGISTRO 0 must be rejected with a message box and a False result, and no window may
        ' stay open.
        Assert.Equal("ExecuteProcess: El registro con el folio [0] no es válido.", Mensaje(Sub() Resultado = New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"ID_REGISTRO", 0}})))
        Assert.False(Resultado)
        Assert.Empty(Application.OpenForms)
    End Sub

    <Theory>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Report, 1)>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Integrador, 2)>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Procedure, 5)>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.TaskList, 1)>
    <InlineData(CLS_OptionTypeInfo.eMinetraElement.Integrador2, 2)>
    Sub MinetraSinTablaDeParametrosEjecutaElElemento(Tipo As CLS_OptionTypeInfo.eMinetraElement, Elemento As Integer)
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.Minetra, .MinetraOptionType = Tipo, .OptionTypeId = Elemento, .MinetraParameters = "CLAVE=&USR"}
        Dim Resultado As Boolean
        ' Runs with no parameter table while MinetraParameters still names &USR. No message box
        ' may appear, and the call must return True.
        Assert.Null(Mensaje(Sub() Resultado = New CLS_Process().ExecuteProcess(Boton, Nothing)))
        Assert.True(Resultado)
    End Sub

    <Fact> Sub ExternalProcessLlamaAlEnsambladoConLaSesion()
        Dim SessionId = New CLS_SESS_VARS().getSessionId()
        ' ExeFullPath points at this test assembly, so Complemento is the class that gets invoked.
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.ExternalProcess, .ExeFullPath = GetType(Complemento).Assembly.Location, .ExeParameters = "&USR &PASS RESP"}
        Assert.Null(Mensaje(Sub() Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"RESP", "si"}, {"&SESSIONID", SessionId}})))
        Assert.Equal("ana secreta RESP " & SessionId, Complemento.Recibido)
        Assert.Equal("si", SqlHelper.ExecuteScalar("SELECT Valor FROM dbSESS_VARS WHERE SessionId = @Id AND Nombre = 'DLL.RESP'", Cs, New SqlParameter("@Id", SessionId)))
    End Sub

    <Theory>
    <InlineData("vacio", Nothing)>
    <InlineData("si", Nothing)>
    <InlineData("ok", Nothing)>
    <InlineData("cero", Nothing)>
    <InlineData("texto", "Falta el RFC")>
    <InlineData("no", "El proceso no se ejecutó correctamente.")>
    <InlineData("ko", "Sin saldo")>
    <InlineData("siete", "El proceso no se ejecutó correctamente. código de error: 7")>
    <InlineData("otra", "Respuesta desconocida: System.Object")>
    Sub PerformDllProcessJuzgaLaRespuesta(Respuesta As String, Esperado As String)
        Dim Boton As New CLS_ButtonInfo With {.ProcessType = CLS_ButtonInfo.eType.ExternalProcess, .ExeFullPath = GetType(Complemento).Assembly.Location, .ExeParameters = "&USR &PASS RESP"}
        ' Record.Exception captures the failure. Its message must be prefixed "PerformDllProcess:
        ' ", and the " Sin saldo " reply is expected trimmed.
        Dim Falla = Record.Exception(Sub() Call New CLS_Process().PerformDllProcess(Boton, New Hashtable From {{"RESP", Respuesta}}))
        Assert.Equal(If(Esperado Is Nothing, Nothing, "PerformDllProcess: " & Esperado), Falla?.Message)
        ' ModAssemblies.ExternalAssemblies is module state shared by all tests. After every case
        ' it must still hold exactly one entry for this file.
        Assert.Single(ModAssemblies.ExternalAssemblies)
    End Sub

    <Fact> Sub OpenOptionProcessesListaYEjecutaLosBotones()
        Dim Programa = "P" & Guid.NewGuid.ToString("N")
        ' Adds one button of Tipo 2 for a unique program name. The unique name keeps earlier runs'
        ' buttons out of the list.
        SqlHelper.ExecuteNonQuery("INSERT INTO dbBOTONES (Programa, Seccion, Nombre, Tipo, TipoElemento, IdElemento) VALUES (@Programa, 'Facturas', N'Ver opción', 2, 10, 2)", Cs, 30, New SqlParameter("@Programa", Programa))
        Using Mdi As New Form With {.IsMdiContainer = True}
            Mdi.Show()
            ' Opens the processes form for record 5 as a child of the MDI container.
            Call New CLS_Process().OpenOptionProcesses(Programa, "Facturas", 5, Nothing, Mdi, True)
            Dim Procesos = Mdi.MdiChildren.OfType(Of xEBC750010).Single
            Assert.Equal(1, Procesos.Controls.OfType(Of ListBox).Single.Items.Count)
            ' Clicking Ejecutar runs the single listed button with ID_REGISTRO 5, so the window it
            ' opens shows "5" in its first cell.
            Procesos.Controls.OfType(Of Button).Single.PerformClick()
            Assert.Equal("5", PrimeraCelda())
        End Using
    End Sub

    <Fact> Sub OpenOptionProcessesSinRegistroAvisa()
        ' Record 0 counts as no selection, and the warning appears before any form is opened.
        Assert.Equal("No ha seleccionado ningún registro.", Mensaje(Sub() Call New CLS_Process().OpenOptionProcesses("P", "S", 0, Nothing, Nothing, False)))
    End Sub
End Class
