Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Campo de una plantilla. Se guardan (dbPLANTILLAS_CAMPOS) las columnas de StoredColumns.
    ''' </summary>
    Public Class CLS_Template_Fields
        ''' <summary>
        ''' FindBy and Save hand SQLFunctions this list as the column set, so only these twelve
        ''' columns make up the stored row in dbPLANTILLAS_CAMPOS. Properties left out, such as the
        ''' Width, TabIndex or isMandatory that EndUser sets, are not part of it, and storing
        ''' another property means adding its name here.
        ''' </summary>
        Private Shared ReadOnly StoredColumns As String() = {"Id", "TemplateId", "FieldName", "SectionType", "Description", "FieldType", "Length", "Hide", "HelpId", "ParentField", "FilterField", "BindingField"}
        Public Property Id As Integer
        Public Property TemplateId As Integer
        Public Property FieldName As String
        Public Property SectionType As String
        Public Property Description As String
        Public Property Documentation As String
        Public Property FieldType As String
        Public Property Letter As String
        Public Property SpecialValidation As String
        Public Property ParentField As String
        Public Property FilterField As String
        ''' <summary>
        ''' CLS_TAB_EST.GetBindingId puts this in its example together with TemplateId and FieldName
        ''' to find a field's HelpId.
        ''' </summary>
        Public Property BindingField As String
        Public Property Validation As String
        Public Property WebService As String
        Public Property Formula As String
        Public Property SpecialFunction As String
        Public Property DefaultValue As String
        ''' <summary>
        ''' CLS_TAB_EST.GetBindingId returns this value as the help of the field it finds, or 0 when
        ''' it finds none.
        ''' </summary>
        Public Property HelpId As Integer
        Public Property BaseField As Integer
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Width As Integer
        Public Property Length As Integer
        Public Property TabIndex As Integer
        Public Property PasswordTable As Integer
        Public Property CalculationOrder As Integer
        Public Property PageIndex As Integer
        Public Property isMandatory As Boolean
        Public Property Read_Only As Boolean
        Public Property Hide As Boolean
        Public Property ActualizaChecka As Boolean
        Public Property IsEmail As Boolean
        Public Property isKeyField As Boolean
        Public Property isPassword As Boolean
        Public Property Unique As Boolean
        Public Property Multiple As Boolean
        Public Property Definitive As Boolean
        Public Property AutomaticSpecialFunction As Boolean
        Public Property View As Boolean
        Public Property HourType As Boolean
        Public Property isTotalizable As Boolean
        Public Property MultiLine As Boolean

        ''' <summary>
        ''' Campos guardados que coinciden con el ejemplo (las propiedades con valor distinto al de un campo nuevo).
        ''' </summary>
        Public Shared Function FindBy(ByVal Filter As CLS_Template_Fields) As CLS_Template_Field_Collection
            ' Results are copied into the collection type so that callers get its case-insensitive
            ' Contains by name.
            Dim Result As New CLS_Template_Field_Collection
            Result.AddRange(SQLFunctions.FindBy("dbPLANTILLAS_CAMPOS", Filter, StoredColumns))
            Return Result
        End Function

        ''' <summary>
        ''' Escribe el campo en su renglón guardado.
        ''' </summary>
        Public Sub Save()
            ' Id takes what SQLFunctions.Save returns, so after a save the object carries the Id
            ' of its stored row.
            Id = SQLFunctions.Save("dbPLANTILLAS_CAMPOS", Me, StoredColumns)
        End Sub
    End Class

    ''' <summary>
    ''' Campos de una plantilla, con índice desde 0.
    ''' </summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)

        ''' <summary>
        ''' Indica si hay un campo con ese nombre, sin distinguir mayúsculas.
        ''' </summary>
        Public Overloads Function Contains(ByVal FieldName As String) As Boolean
            ' Ordinal comparison that ignores case: a field named ClientId matches "clientid".
            ' Overloads keeps List.Contains available for a field object. A field whose FieldName
            ' is Nothing matches only when the argument is Nothing too.
            Return Exists(Function(f) String.Equals(f.FieldName, FieldName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class
End Namespace
