Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook
    ''' <summary>
    ''' Abre un elemento de Minetra por su Id (dbELEMENTOS): cada elemento abre su propia ventana con los renglones que selecciona su sentencia; un procedimiento solo ejecuta la suya.
    ''' </summary>
    Public Class CLS_eBookElement
        Public Sub ExecuteSubSet(OptionTypeId As Integer, SessionId As Integer, Modal As Boolean)
            ' Reads the element by id and shows its statement's rows in a new window, binding the
            ' session id as @SessionId.
            Mostrar(OptionTypeId, New SqlParameter("@SessionId", SessionId))
        End Sub

        Public Sub ExecuteReport(OptionTypeId As Integer, SessionId As Integer)
            Mostrar(OptionTypeId, New SqlParameter("@SessionId", SessionId))
        End Sub

        Public Sub ExecuteBook(OptionTypeId As Integer, ParameterValues As Hashtable)
            ' Each Hashtable entry becomes a parameter named "@" plus its key. For example,
            ' {"CLAVE", "VTA-01"} is bound as @CLAVE = 'VTA-01'.
            Mostrar(OptionTypeId, Parametros(ParameterValues))
        End Sub

        Public Sub ExecuteView(OptionTypeId As Integer, ParameterValues As Hashtable)
            Mostrar(OptionTypeId, Parametros(ParameterValues))
        End Sub

        Public Sub ExecuteCube(OptionTypeId As Integer)
            ' The statement runs with no parameters.
            Mostrar(OptionTypeId)
        End Sub

        Public Sub ExecuteIntegrador(OptionTypeId As Integer, Folio As Integer)
            ' The folio is bound as @Folio, not @SessionId.
            Mostrar(OptionTypeId, New SqlParameter("@Folio", Folio))
        End Sub

        Public Sub ExecuteProcedure(OptionTypeId As Integer, SessionId As Integer)
            ' This is the only Execute method that opens no window. It runs the element's
            ' statement as a non-query with a 30-second timeout and only @SessionId bound.
            SqlHelper.ExecuteNonQuery(Definicion(OptionTypeId)("Sentencia").ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 30, New SqlParameter("@SessionId", SessionId))
        End Sub

        Public Sub ExecuteTaskList(OptionTypeId As Integer, SessionId As Integer)
            Mostrar(OptionTypeId, New SqlParameter("@SessionId", SessionId))
        End Sub

        Public Sub ExecuteDashboard(OptionTypeId As Integer, SessionId As Integer)
            Mostrar(OptionTypeId, New SqlParameter("@SessionId", SessionId))
        End Sub

        Public Sub ExecuteIntegrador2(OptionTypeId As Integer, Optional RowId As Integer = 0)
            ' When RowId is omitted, the statement runs with @Folio = 0.
            Mostrar(OptionTypeId, New SqlParameter("@Folio", RowId))
        End Sub

        Public Sub ExecuteCtrlCalendario(OptionTypeId As Integer, ParameterValues As Hashtable)
            Mostrar(OptionTypeId, Parametros(ParameterValues))
        End Sub

        Private Function Definicion(OptionTypeId As Integer) As DataRow
            ' An unknown id throws with the id in the message instead of returning an empty row.
            ' Every Execute method goes through this lookup first.
            Dim DATA = SqlHelper.ExecuteDatatable("SELECT Nombre, Sentencia FROM dbELEMENTOS WHERE Id = @Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Id", OptionTypeId))
            If DATA.Rows.Count = 0 Then Throw New Exception(String.Format("CLS_eBookElement: El elemento [{0}] no existe.", OptionTypeId))
            Return DATA.Rows(0)
        End Function

        Private Function Parametros(ParameterValues As Hashtable) As SqlParameter()
            ' A missing table gives an empty parameter array, so the statement runs
            ' unparameterized.
            If ParameterValues Is Nothing Then Return New SqlParameter() {}
            Return ParameterValues.Keys.Cast(Of Object).Select(Function(Key) New SqlParameter("@" & Key.ToString, ParameterValues(Key))).ToArray
        End Function

        Private Sub Mostrar(OptionTypeId As Integer, ParamArray Parametros As SqlParameter())
            Dim Elemento = Definicion(OptionTypeId)
            ' Each call builds a separate non-modal window with no owner, filled by one read-only
            ' grid.
            Dim Ventana As New Form With {.Width = 800, .Height = 500}
            Ventana.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True})
            Ventana.Text = Elemento("Nombre").ToString
            ' Controls(0) is the grid added above, since it is the form's only control.
            CType(Ventana.Controls(0), DataGridView).DataSource = SqlHelper.ExecuteDatatable(Elemento("Sentencia").ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, Parametros)
            Ventana.Show()
        End Sub
    End Class
End Namespace
