' Saves and looks up hotel-company relations by handing them to CLS_HotelCompanyRelationDAL. Save
' chooses insert or update from the relation's Id, and FindBy passes the relation through as the
' search criteria.
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CRM.EntityObjects

Namespace CRM.BusinessLayer
Public Class CLS_HotelCompanyRelationBAL

    ''' <summary>
    ''' An Id of 0 means the relation is new and is inserted; any other Id updates the existing
    ''' relation. Either way the DAL's integer result is returned.
    ''' </summary>
    Public Shared Function Save(ByVal Relation As CLS_HotelCompanyRelationInfo) As Integer
        Try
            If Not Relation Is Nothing Then
                If Relation.Id = 0 Then
                    Return CLS_HotelCompanyRelationDAL.Insert(Relation)
                Else
                    Return CLS_HotelCompanyRelationDAL.Update(Relation)
                End If
            Else
                ' This is thrown inside the Try, so the caller receives it with the
                ' "HotelCompanyRelationBAL.Save:" prefix added.
                Throw New Exception("No recibí una instancia de la clase HotelCompanyRelationInfo")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("HotelCompanyRelationBAL.Save: {0}", ex.Message)
            System.Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Unlike Save, errors from the data layer reach the caller unwrapped and are not logged.
    ''' </summary>
    Public Shared Function FindBy(ByVal Relation As CLS_HotelCompanyRelationInfo) As List(Of CLS_HotelCompanyRelationInfo)

        Return CLS_HotelCompanyRelationDAL.FindBy(Relation)

    End Function

End Class

End Namespace
