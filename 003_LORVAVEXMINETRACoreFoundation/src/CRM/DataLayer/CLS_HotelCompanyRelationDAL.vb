Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Namespace CRM.DataLayer
    ''' <summary>
    ''' Relaciones hotel-compañía en el book crmHotelCompanyRelation de la base del sistema; NUM_DOC es el Id.
    ''' </summary>
    Public Class CLS_HotelCompanyRelationDAL
        ''' <summary>
        ''' Also used by CLS_HotelCompanyDAL to find the relation table it joins on.
        ''' </summary>
        Public Const BookName As String = "crmHotelCompanyRelation"

        ''' <summary>
        ''' Inserta la relación y devuelve su Id nuevo.
        ''' </summary>
        Public Shared Function Insert(ByVal Relation As CLS_HotelCompanyRelationInfo) As Integer
            ' InsertinBook assigns NUM_DOC inside its transaction. Relation.Id is neither read nor
            ' updated, so the caller must keep the returned value.
            Try
                Return Functions.InsertinBook(BookName, GetFields(Relation), Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception("CLS_HotelCompanyRelationDAL.Insert: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Actualiza la relación NUM_DOC = Id; devuelve los renglones afectados.
        ''' </summary>
        Public Shared Function Update(ByVal Relation As CLS_HotelCompanyRelationInfo) As Integer
            ' Relation.Id is the NUM_DOC. The result is 0 when no row has it, including Id 0 for a
            ' relation never inserted.
            Try
                Return Functions.UpdateinBook(BookName, GetFields(Relation), Nothing, Relation.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception("CLS_HotelCompanyRelationDAL.Update: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Consulta por ejemplo: cada propiedad distinta de 0 es un criterio.
        ''' </summary>
        Public Shared Function FindBy(ByVal Relation As CLS_HotelCompanyRelationInfo) As List(Of CLS_HotelCompanyRelationInfo)
            ' Starting from NUM_DOC > 0 keeps only live rows, so a negative Id criterion never
            ' matches. For IdHotel 5 alone the query becomes "... where NUM_DOC > 0 and IdHotel =
            ' @IdHotel". All three parameters are sent even when unused. An empty list comes back
            ' when nothing matches.
            Try
                Dim Sql = "select * from " & Functions.GetHeaderTableName(BookName) & " where NUM_DOC > 0"
                If Relation.Id <> 0 Then Sql &= " and NUM_DOC = @Id"
                If Relation.IdHotel <> 0 Then Sql &= " and IdHotel = @IdHotel"
                If Relation.IdCompany <> 0 Then Sql &= " and IdCompany = @IdCompany"
                Dim DATA = SqlHelper.ExecuteDatatable(Sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@Id", Relation.Id),
                    New SqlParameter("@IdHotel", Relation.IdHotel), New SqlParameter("@IdCompany", Relation.IdCompany))
                ' Row values convert implicitly to Integer. A DBNull in IdHotel or IdCompany
                ' throws, and the exception is rewrapped with this method's name.
                Return DATA.Rows.Cast(Of DataRow).Select(Function(Row) New CLS_HotelCompanyRelationInfo With {.Id = Row("NUM_DOC"), .IdHotel = Row("IdHotel"), .IdCompany = Row("IdCompany")}).ToList
            Catch ex As Exception
                Throw New Exception("CLS_HotelCompanyRelationDAL.FindBy: " & ex.Message)
            End Try
        End Function

        Private Shared Function GetFields(ByVal Relation As CLS_HotelCompanyRelationInfo) As List(Of CLS_FieldValues)
            Return New List(Of CLS_FieldValues) From {New CLS_FieldValues("IdHotel", Relation.IdHotel, FieldType.Numero), New CLS_FieldValues("IdCompany", Relation.IdCompany, FieldType.Numero)}
        End Function
    End Class
End Namespace
