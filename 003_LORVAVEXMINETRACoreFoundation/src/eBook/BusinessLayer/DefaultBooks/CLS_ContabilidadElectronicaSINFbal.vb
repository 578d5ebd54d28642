' Reads project settings from a configuration book in the system database, builds a connection
' string for a project database from them, and looks up grouped-receipt rows and master-record ids
' in that database. GetIdGuardataProject returns the id that GetStringConexionGuardata takes, and
' its string is the connection argument that GetIdsXMLsAgrupados and IdGudardata expect. Book
' names are first resolved to physical header table names through CLS_MAESTRA or CLS_Book, and an
' empty name skips the query. UpdateIdGuardata writes to the system database through the global
' connection string, and the public query methods rethrow errors as plain Exceptions carrying only
' the message.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess


Namespace eBook.BusinessLayer.DefaultBooks
   Public Class CLS_ContabilidadElectronicaSINFbal
      ''' <summary>
      ''' Book name that IdGudardata resolves, through CLS_Book.GetBook, to the master table it
      ''' searches by UUID in the project database.
      ''' </summary>
      Public Const m_BookName As String = "gMaestra"
      Private HeaderTableName As String = ""

      ''' <summary>
      ''' Backing field for ConnectionString, read only by GetIdGuardataProject and
      ''' GetPathGuardataProject; the other methods take their connection as a parameter or from the
      ''' global configuration.
      ''' </summary>
      Private m_ConnectionString As String
      Public Property ConnectionString() As String
         Get
            Return m_ConnectionString
         End Get
         Set(ByVal Value As String)
            m_ConnectionString = Value
         End Set
      End Property


      ''' <summary>
      ''' constructor de la clase
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub New()
         ' A blank global connection string leaves the property as Nothing, so ConnectionString
         ' would then have to be assigned before the two configuration lookups are called.
         If (String.IsNullOrWhiteSpace(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString) = False) Then
            ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
         End If
      End Sub

      ''' <summary>
      ''' Obtenemos el Id del proyecto Contar con los datos bancarios por los menos para guardar el comprobante del calculo del IVA
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function GetIdGuardataProject() As Integer
         Dim MaxIdProyectoGuardata As Integer = 0
         Try
            Dim m_cls_maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_cls_maestra.ConnectionString = m_ConnectionString
            ' The book "eConfigGral" is resolved to its header table name; if no name comes back
            ' the query is skipped and 0 is returned.
            Dim HeaderTableName As String = m_cls_maestra.GetHeaderTableName("eConfigGral")
            If Not String.IsNullOrEmpty(HeaderTableName) Then
               Dim dtPoliza As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM " & HeaderTableName & " WHERE NUM_DOC > 0", Me.ConnectionString)
               If dtPoliza IsNot Nothing Then
                  ' Only the first returned row is read, so the setting comes from a single
                  ' configuration record; an empty result also yields 0.
                  If dtPoliza.Rows.Count > 0 Then
                     ' A DBNull column maps to 0, otherwise the value goes through CInt, so a
                     ' stored 7 returns 7.
                     MaxIdProyectoGuardata = CInt(IIf(IsDBNull(dtPoliza.Rows(0)("IdProyectoGuardata")), 0, dtPoliza.Rows(0)("IdProyectoGuardata")))
                  End If
               End If
            End If
            Return MaxIdProyectoGuardata
         Catch ex As Exception
            Throw New Exception(ex.Message)
         End Try
      End Function

      ''' <summary>
      ''' Obtenemos la cadena de conexion del proyecto de Guardata segun el tipo de conexion solicitado
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function GetStringConexionGuardata(idGuardataProject As Integer, Optional TipoConexion As String = "EBOOK") As String
         Dim SQLString As String = ""
         Dim entityProyectoInfo As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
         Try
            ' The project is looked up first through GetProjectFromSys; only when that returns
            ' Nothing is the license service proxy activated with LicenseServiceActive and then
            ' asked for the same id.
            Dim Proyecto As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project
            entityProyectoInfo = Proyecto.GetProjectFromSys(idGuardataProject)
            If entityProyectoInfo Is Nothing Then
               Dim clsProxyLcoalServce As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
               clsProxyLcoalServce.LicenseServiceActive()
               entityProyectoInfo = clsProxyLcoalServce.GetProject(idGuardataProject)
            End If

            ' TipoConexion picks which four fields build the string: "EBOOK", the default, uses
            ' the Ebook server, user, password and database, and "PASS" uses the Password ones;
            ' the comparison is case-sensitive, so "ebook" or any other value matches neither
            ' check.
            If TipoConexion = "EBOOK" Then
               If entityProyectoInfo IsNot Nothing Then
                  SQLString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(entityProyectoInfo.EbookServer, entityProyectoInfo.EbookUser, entityProyectoInfo.EbookPassword, entityProyectoInfo.EbookDatabase)
               End If
            End If


            If TipoConexion = "PASS" Then
               If entityProyectoInfo IsNot Nothing Then
                  SQLString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(entityProyectoInfo.PasswordServer, entityProyectoInfo.PasswordUser, entityProyectoInfo.PasswordPassword, entityProyectoInfo.PasswordDatabase)
               End If
            End If

            ' Empty when neither source found the project or TipoConexion matched neither option,
            ' so callers need to test for an empty string.
            Return SQLString

         Catch ex As Exception
            ' Rewrapping keeps only the message; callers receive a plain Exception without the
            ' original type or inner exception.
            Throw New Exception(ex.Message)
         End Try
      End Function

      ''' <summary>
      ''' Obtenemos el Path del poryecto para almacenar eXML generados
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function GetPathGuardataProject() As String
         Dim PathProyectoGuardataProject As String = ""
         Try
            Dim m_cls_maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            m_cls_maestra.ConnectionString = m_ConnectionString
            ' Same lookup as GetIdGuardataProject on the same table and first row, but reading
            ' PathProyectoGuardata; DBNull, no rows or no table name all give an empty string.
            Dim HeaderTableName As String = m_cls_maestra.GetHeaderTableName("eConfigGral")
            If Not String.IsNullOrEmpty(HeaderTableName) Then
               Dim dtPoliza As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM " & HeaderTableName & " WHERE NUM_DOC > 0", Me.ConnectionString)
               If dtPoliza IsNot Nothing Then
                  If dtPoliza.Rows.Count > 0 Then
                     PathProyectoGuardataProject = CStr(IIf(IsDBNull(dtPoliza.Rows(0)("PathProyectoGuardata")), "", dtPoliza.Rows(0)("PathProyectoGuardata")))
                  End If
               End If
            End If
            Return PathProyectoGuardataProject
         Catch ex As Exception
            Throw New Exception(ex.Message)
         End Try
      End Function

      ''' <summary>
      ''' Obtiene los Ids de los XMLs agrupados
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function GetIdsXMLsAgrupados(IdGrupoXMLs As String, GuardataStringConexion As String) As DataTable
         Dim HeaderTableNameGruposComprobantes As String = ""
         Dim dtGruposComprobantes As DataTable = Nothing
         Try

            ' The book is resolved with CLS_Book against the supplied connection, not the
            ' instance's, so the group table name comes from the project database.
            Dim clsBook = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book()
            clsBook.ConnectionString = GuardataStringConexion
            'Obtenemos Nombre de la Tabla de Comfiguracion
            Dim bookName As String = "gGruposComprobantes"
            Dim gGruposComprobantesInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo = clsBook.GetBook(bookName)
            If gGruposComprobantesInfo IsNot Nothing Then
               HeaderTableNameGruposComprobantes = gGruposComprobantesInfo.HeaderTableName
            End If

            ' A missing book makes the method return Nothing; when the book exists but no row
            ' matches, EjecutarConsultaParametrizada returns an empty table instead.
            If HeaderTableNameGruposComprobantes <> "" Then
               ' The table name is concatenated because identifiers cannot be SQL parameters,
               ' while the group id is bound as @GruposNombreId.
               dtGruposComprobantes = EjecutarConsultaParametrizada("SELECT * FROM " & HeaderTableNameGruposComprobantes & " WHERE num_doc > 0" & " AND GruposNombreId = @GruposNombreId", GuardataStringConexion, New SqlParameter("@GruposNombreId", IdGrupoXMLs))
            End If

            Return dtGruposComprobantes
         Catch ex As Exception
            Throw New Exception(ex.Message)
         End Try
      End Function


      ''' <summary>
      ''' Obtiene el IdGuardata de un Archivo XMl, para saber si ya Existe en el Sistema
      ''' </summary>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function IdGudardata(UUID As String, GuardataStringConexion As String) As Integer
         Try
            ' A null or empty UUID returns 0 without opening a connection, the same value returned
            ' when no record matches.
            If String.IsNullOrEmpty(UUID) Then
               Return 0
            End If
            Dim headerTableName As String = ""
            Dim bookName As String = m_BookName 'NOMBRE DEL LIBRO ASOCIADA A LA disponibilidad
            Dim Entity As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim clsBook = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book()
            clsBook.ConnectionString = GuardataStringConexion
            Entity = clsBook.GetBook(bookName) 'Obtengo la configuracion del libro
            If Not Entity Is Nothing Then
               headerTableName = Entity.HeaderTableName 'Nombre de la tabla maestra de la configuracion del libro
            End If
            Dim sql As StringBuilder = New StringBuilder
            sql.AppendFormat("SELECT NUM_DOC FROM {0} ", headerTableName)
            sql.Append("WHERE UUID=@UUID AND NUM_DOC >0")
            Dim dt As DataTable = EjecutarConsultaParametrizada(sql.ToString, GuardataStringConexion, New SqlParameter("@UUID", UUID)) 'Obtner Id de Guardata
            If Not dt Is Nothing Then
               If dt.Rows.Count > 0 Then
                  ' The first column, NUM_DOC, is turned into a string and converted back by the
                  ' Integer return type, so a stored 42 returns 42.
                  Return dt.Rows(0)(0).ToString ' Regresamos el valor del Id de Guardata
               End If
            End If
            Return 0
         Catch ex As Exception
            Throw New Exception(String.Format("IdGudardata:{0}", ex.Message))
         End Try
      End Function

      ''' <summary>
      ''' Actualiza el Id de Guardata correspondiente a la Poliza en el Sistema
      ''' El Campo se Llama IdGuardata
      ''' </summary>
      ''' <param name="IdGuardata"></param>
      ''' <param name="IdEpoliza"></param>
      ''' <remarks></remarks>
      Public Sub UpdateIdGuardata(IdGuardata As Integer, IdEpoliza As Integer)
         Try
            ' If either id is 0 the method returns without touching the database.
            If IdGuardata = 0 Or IdEpoliza = 0 Then
               Return
            End If
            Dim HeaderTableName As String = ""
            'Obtenemos el Nombre de la tabla asociada a la configuracion de Guardata
            Dim BookName As String = "epoliza"
            Dim ClsBook As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            ' Unlike the lookups, both the epoliza book and the update go through the global
            ' system connection string, not the instance's ConnectionString.
            ClsBook.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim EntityBook = ClsBook.GetBook(BookName)
            If Not EntityBook Is Nothing Then
               HeaderTableName = EntityBook.HeaderTableName
            End If

            Dim Sql As New StringBuilder
            'Armamos la sentencia que nos ayudara a actualizar el IdGuardata
            Sql.AppendFormat("UPDATE {0} ", HeaderTableName)
            Sql.AppendLine(" SET ")
            ' Both values are Integers, so only digits and a sign reach the text; for IdGuardata
            ' 15 and IdEpoliza 230 the statement ends with IDGUARDATA=15 WHERE NUM_DOC=230.
            Sql.AppendFormat(" IDGUARDATA={0}  ", IdGuardata)
            Sql.AppendFormat("WHERE NUM_DOC={0} ", IdEpoliza)

            'Actualizamos el valor de IdGuardata
            SqlHelper.ExecuteNonQuery(Sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
         Catch ex As Exception
            Throw New Exception(String.Format("IdGudardata:{0}", ex.Message))
         End Try
      End Sub

      ''' <summary>
      ''' Ejecuta una consulta con parametros y regresa el resultado en una tabla
      ''' </summary>
      Private Shared Function EjecutarConsultaParametrizada(sqlText As String, connectionString As String, ParamArray parametros() As SqlParameter) As DataTable
         ' Fill opens and closes the connection itself and the Using blocks dispose each object,
         ' so the result is a filled or empty DataTable, never Nothing.
         Dim dt As New DataTable
         Using cn As New SqlConnection(connectionString)
            Using cmd As New SqlCommand(sqlText, cn)
               ' ParamArray lets callers pass zero or more parameters; a SqlParameter can belong
               ' to only one command's collection, so each call needs new parameter objects.
               cmd.Parameters.AddRange(parametros)
               Using da As New SqlDataAdapter(cmd)
                  da.Fill(dt)
               End Using
            End Using
         End Using
         Return dt
      End Function


   End Class
End Namespace
