Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook
    ''' <summary>
    ''' Variables de sesión (dbSESS_VARS): un proceso guarda valores con putVar y el elemento, EXE o DLL que abre los lee con el Id de la sesión.
    ''' </summary>
    Public Class CLS_SESS_VARS
        Private SessionId As Integer

        ''' <summary>
        ''' Abre una sesión nueva (dbSESIONES).
        ''' </summary>
        Public Sub New()
            Try
                SessionId = SqlHelper.ExecuteScalar("INSERT INTO dbSESIONES (Fecha) VALUES (GETDATE()); SELECT SCOPE_IDENTITY()", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception("CLS_SESS_VARS.New: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Se une a una sesión abierta.
        ''' </summary>
        Public Sub New(ByVal SessionId As Integer)
            Me.SessionId = SessionId
        End Sub

        Public Function getSessionId() As Integer
            Return SessionId
        End Function

        Public Sub putVar(ByVal Name As String, ByVal Value As Object)
            Try
                SqlHelper.ExecuteNonQuery("DELETE FROM dbSESS_VARS WHERE SessionId = @SessionId AND Nombre = @Nombre; INSERT INTO dbSESS_VARS (SessionId, Nombre, Valor) VALUES (@SessionId, @Nombre, @Valor)",
                    LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 30, New SqlParameter("@SessionId", SessionId), New SqlParameter("@Nombre", Name), New SqlParameter("@Valor", Convert.ToString(Value)))
            Catch ex As Exception
                Throw New Exception("CLS_SESS_VARS.putVar: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
