Imports LORVAVEX.PROCNASA.DataAccess
Namespace CRM.DataLayer
    ''' <summary>
    ''' Compañías de los hoteles en la base del sistema (books crmHotelCompany y crmHotelCompanyRelation).
    ''' </summary>
    Public Class CLS_HotelCompanyDAL
        ''' <summary>
        ''' Compañías vivas relacionadas con el hotel; una tabla vacía cuando no tiene.
        ''' </summary>
        Public Shared Function GetLocalHotelCompanies(ByVal HotelId As Integer) As DataTable
            Try
                Dim Sql = String.Format("select C.* from {0} as C inner join {1} as R on R.IdCompany = C.NUM_DOC where R.IdHotel = @IdHotel and R.NUM_DOC > 0 and C.NUM_DOC > 0",
                    Functions.GetHeaderTableName("crmHotelCompany"), Functions.GetHeaderTableName(CLS_HotelCompanyRelationDAL.BookName))
                Return SqlHelper.ExecuteDatatable(Sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@IdHotel", HotelId))
            Catch ex As Exception
                Throw New Exception("CLS_HotelCompanyDAL.GetLocalHotelCompanies: " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
