Imports LORVAVEX.PROCNASA.DataAccess
Namespace Welravia.BusinessLayer
    ''' <summary>
    ''' Menú del sistema (dbMENU) y permisos de sus opciones (dbPERMISOS) por usuario (U), puesto (P) y grupo (G).
    ''' </summary>
    Public Class CLS_MenuPermitions

        Public Function GetMenuAll() As DataTable
            Try
                Return SqlHelper.ExecuteDatatable("SELECT ID, IDPADRE00, OPCION00, CLAVES00 FROM dbMENU ORDER BY ID", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception("CLS_MenuPermitions.GetMenuAll: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Por cada opción (ID_ITEM) el permiso del usuario (Permiso), de su puesto (Permiso2) y de su grupo (Permiso3); 1 = concedido.
        ''' </summary>
        Public Function GetAllUserPermitionsV2(ByVal Usuario As String, ByVal PositionCode As String, ByVal GroupCode As String) As DataTable
            Try
                Return SqlHelper.ExecuteDatatable("SELECT m.ID AS ID_ITEM, ISNULL(u.Permiso, 0) AS Permiso, ISNULL(p.Permiso, 0) AS Permiso2, ISNULL(g.Permiso, 0) AS Permiso3 FROM dbMENU m" &
                    " LEFT JOIN dbPERMISOS u ON u.ID_ITEM = m.ID AND u.Tipo = 'U' AND u.Clave = @Usuario" &
                    " LEFT JOIN dbPERMISOS p ON p.ID_ITEM = m.ID AND p.Tipo = 'P' AND p.Clave = @Puesto" &
                    " LEFT JOIN dbPERMISOS g ON g.ID_ITEM = m.ID AND g.Tipo = 'G' AND g.Clave = @Grupo", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                    New SqlParameter("@Usuario", Usuario), New SqlParameter("@Puesto", PositionCode), New SqlParameter("@Grupo", GroupCode))
            Catch ex As Exception
                Throw New Exception("CLS_MenuPermitions.GetAllUserPermitionsV2: " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
