Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Namespace CHK_NET.BusinessLayer
    ''' <summary>
    ''' Proyectos registrados en la base del sistema (tabla chkProyectos).
    ''' </summary>
    Public Class CLS_Project
        ''' <summary>
        ''' Regresa el proyecto registrado en la base del sistema, o Nothing cuando no está.
        ''' </summary>
        Public Function GetProjectFromSys(ByVal IdProject As Integer) As CLS_ProjectInfo
            Try
                Dim DATA = SqlHelper.ExecuteDatatable("select * from chkProyectos where IdProyecto = @IdProyecto", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@IdProyecto", IdProject))
                If DATA.Rows.Count = 0 Then Return Nothing
                Dim Row = DATA.Rows(0)
                Return New CLS_ProjectInfo With {.EbookServer = Row("EbookServer").ToString, .EbookUser = Row("EbookUser").ToString, .EbookPassword = Row("EbookPassword").ToString,
                    .EbookDatabase = Row("EbookDatabase").ToString, .PasswordServer = Row("PasswordServer").ToString, .PasswordUser = Row("PasswordUser").ToString,
                    .PasswordPassword = Row("PasswordPassword").ToString, .PasswordDatabase = Row("PasswordDatabase").ToString}
            Catch ex As Exception
                Throw New Exception("CLS_Project.GetProjectFromSys: " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
