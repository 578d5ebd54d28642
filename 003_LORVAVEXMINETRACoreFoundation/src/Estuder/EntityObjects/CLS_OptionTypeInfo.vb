Namespace Estuder.EntityObjects
    Public Class CLS_OptionTypeInfo
        ''' <summary>
        ''' Elementos internos que abre una opción de menú o un botón.
        ''' </summary>
        Public Enum eMinetraElement
            Subset = 1
            Report = 2
            Book = 3
            Grid = 4
            Cubo = 5
            Integrador = 6
            Procedure = 7
            TaskList = 8
            Dashboard = 9
            Integrador2 = 10
            Scheduler = 11
        End Enum
    End Class
End Namespace
