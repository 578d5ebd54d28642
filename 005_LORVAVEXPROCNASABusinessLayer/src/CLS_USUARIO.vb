Namespace Global.LORVAVEX.PROCNASA.Classes

    Public Class CLS_USUARIO
        Public Property Login As String
        Public Property Password As String
        Public Property Nombre As String
        Public Property Iniciales As String
        Public Property PositionCode As String
        Public Property GroupCode As String

        ''' <summary>
        ''' Todos los usuarios (dbUSUARIOS): id, inicpw (iniciales) y nombre.
        ''' </summary>
        Public Shared Function GetAllUsuario_() As DataTable
            ' There is no filter and no ORDER BY, so rows come back in whatever order the server
            ' returns; SystemConnectionString must be set in [GLOBAL].CONFIG first.
            Return DataAccess.SqlHelper.ExecuteDatatable("SELECT id, inicpw, nombre FROM dbUSUARIOS", [GLOBAL].CONFIG.SystemConnectionString)
        End Function

        ''' <summary>
        ''' El usuario con esas iniciales (dbUSUARIOS.inicpw).
        ''' </summary>
        Public Shared Function GetUsuaurioByIniciales_(Iniciales As String) As CLS_USUARIO
            ' The initials travel as a parameter, so quotes inside them need no escaping.
            Dim DATA = DataAccess.SqlHelper.ExecuteDatatable("SELECT inicpw, nombre, puesto, grupo FROM dbUSUARIOS WHERE inicpw = @inicpw", [GLOBAL].CONFIG.SystemConnectionString, New SqlParameter("@inicpw", Iniciales))
            ' A missing user throws instead of returning Nothing; with duplicate initials, the
            ' first row returned is used.
            If DATA.Rows.Count = 0 Then Throw New Exception(String.Format("CLS_USUARIO.GetUsuaurioByIniciales_: El usuario [{0}] no existe.", Iniciales))
            Dim Row = DATA.Rows(0)
            ' DBNull columns become empty strings through ToString; Login and Password are not
            ' read and stay Nothing.
            Return New CLS_USUARIO With {.Iniciales = Row("inicpw").ToString, .Nombre = Row("nombre").ToString, .PositionCode = Row("puesto").ToString, .GroupCode = Row("grupo").ToString}
        End Function
    End Class

End Namespace
