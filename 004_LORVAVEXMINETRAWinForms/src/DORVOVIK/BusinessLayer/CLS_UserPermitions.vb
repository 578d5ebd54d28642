' Builds an Excel sheet that crosses menu options with users and puts an X in each cell where a
' user holds a permission on that option. GetOpcionesModulos flattens the menu table into its
' childless options. Each option is labelled with the root module it was found under, and the list
' is sorted. The export then writes one column per option and, for each user, calls
' SetPermisosdelUsuario and SelecciondeOpcionesporPermiso to get that user's permissions and mark
' them in the user's row. The methods share state through the class fields, so the menu table must
' be loaded and flattened before any column or permission work. Progress is reported to the caller
' through custom callback events.
Imports LORVAVEX.PROCNASA.Classes
Imports System.Windows.Forms
Imports System.Linq
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.CoreFoundation.Welravia.BusinessLayer
Imports ClosedXML.Excel

Namespace DORVOVIK.BusinessLayer

Public Class CLS_UserPermitions
    Dim CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Holds the user resolved for the current row of the all-users export.
    ''' </summary>
    Dim mUSUARIO As CLS_USUARIO
    Dim m_PermitionBAL As CLS_MenuPermitions
    ''' <summary>
    ''' User rows read once per export; the "inicpw" column supplies the initials used to look each
    ''' user up.
    ''' </summary>
    Dim dtUSUARIOS As DataTable
    ''' <summary>
    ''' Permission rows of the user being written, replaced by each SetPermisosdelUsuario call.
    ''' </summary>
    Dim dtPermisosUsuario As DataTable
    ''' <summary>
    ''' Whole menu table with ID, IDPADRE00, OPCION00 and CLAVES00; it must be loaded before
    ''' GetOpcionesModulos runs.
    ''' </summary>
    Dim dtMenuGeneral As DataTable
    ''' <summary>
    ''' Entries are (menu ID, root module name, option text, CLAVES00). GetOpcionesModulos appends
    ''' to this list, and nothing in this class empties it, so a second export on the same instance
    ''' starts from the earlier entries.
    ''' </summary>
    Public ListaOrdenamientodeOpciones As New List(Of (Integer, String, String, String))
    ''' <summary>
    ''' Entries are (menu ID, header row, sheet column), so a permission's menu ID can be turned
    ''' into the column that gets its X.
    ''' </summary>
    Private lista_de_celdas_insertadas_numero_de_celda As New List(Of (Integer, Integer, Integer))
    ''' <summary>
    ''' Entries are (ID_ITEM, Permiso, Permiso2, Permiso3). The integer permissions are stored as
    ''' their text because the tuple fields are String, so a permission of 1 is held as "1".
    ''' </summary>
    Public listaSelecciondeOpcionesporPermiso As New List(Of (Integer, String, String, String))
    ''' <summary>
    ''' Initials of the user on the current row, taken from the "inicpw" column.
    ''' </summary>
    Private usuario As String


    ''' <summary>
    ''' Walks the parent links from each root row (IDPADRE00 = 0) down to the rows that have no
    ''' children. Only those leaf rows become sheet columns, each tagged with its root's OPCION00 as
    ''' the section name.
    ''' </summary>
    Private Sub GetOpcionesModulos()
        Try
            Dim nivel2 As New List(Of (Integer, String, String))
            Dim nivel3 As New List(Of (Integer, String, String))
            Dim listaHijos_Nivel3As_Nivel2 As New List(Of (Integer, String, String))
            Dim sonDelNivel3_y_modulo As New List(Of (Integer, String, String))
            Dim modulos_Nivel1 As New List(Of (Integer, String, String))

            Dim seccion_Modulo As String = String.Empty
            Dim IDPADRE00 As Integer
            Dim ID As Integer
            Dim OPCION00 As String
            ' The parent value is stored in the String slot of the tuple as text; only Item1 and
            ' Item3 are read later.
            For Each MenuNivel1 As DataRow In dtMenuGeneral.Rows
                IDPADRE00 = Convert.ToInt32(MenuNivel1("IDPADRE00"))
                ID = Convert.ToInt32(MenuNivel1("ID"))
                OPCION00 = MenuNivel1("OPCION00").ToString()
                If IDPADRE00 = 0 Then
                    modulos_Nivel1.Add((ID, IDPADRE00, OPCION00))
                End If
            Next
            ' nivel2 and nivel3 are not reset between modules, so later modules scan earlier
            ' modules' level-2 nodes again. The grouping by ID at the end of each pass keeps the
            ' first entry found, and that entry carries the earlier module's label.
            For Each MODULO1 In modulos_Nivel1
                seccion_Modulo = MODULO1.Item3
                Dim idPadreBuscado As Integer = MODULO1.Item1
                ' Scans the whole table for the direct children of the current root.
                For Each HIJO As DataRow In dtMenuGeneral.Rows
                    'Capturo todos los nodeos con IDPARENT00 = MODULO.ID 
                    Dim idPadreHijo As Integer = Convert.ToInt32(HIJO("IDPADRE00"))
                    Dim idHijo As Integer = Convert.ToInt32(HIJO("ID"))
                    Dim option00 As String = HIJO("OPCION00").ToString()
                    If idPadreHijo = idPadreBuscado Then
                        'nivel 2
                        nivel2.Add((idHijo, option00, seccion_Modulo))
                    End If

                Next

                ' A level-2 node without children is itself an option. If it has children, they
                ' are queued with the current module name for the deeper passes.
                For Each NoddeNivel2 In nivel2
                    'AQUI BUSCA SI EL NIVEL2 TIENE HIJOS
                    Dim idNivel2 As Integer = NoddeNivel2.Item1
                    Dim optionNivel2 As String = NoddeNivel2.Item2
                    Dim modulo2 As String = NoddeNivel2.Item3
                    Dim TieneHijos As Boolean = False
                    For Each HIJO As DataRow In dtMenuGeneral.Rows
                        'Capturo todos los nodeos con IDPARENT00 = MODULO.ID 
                        Dim idPadreHijo As Integer = Convert.ToInt32(HIJO("IDPADRE00"))
                        'SI LOS HUBERA
                        If idPadreHijo = idNivel2 Then
                            TieneHijos = True
                            Dim idHijo As Integer = Convert.ToInt32(HIJO("ID"))
                            Dim option00 As String = HIJO("OPCION00").ToString()
                            Dim nombremodulo As String = seccion_Modulo
                            listaHijos_Nivel3As_Nivel2.Add((idHijo, option00, nombremodulo))
                        End If
                    Next
                    'AQUI EVALUA SI; El nodo no tiene hijos, añádelo a nivel3
                    If TieneHijos = False Then
                        nivel3.Add((idNivel2, optionNivel2, modulo2))
                    End If
                Next

                ' Alternates between two work lists, going down two levels per round. Children of
                ' listaHijos_Nivel3As_Nivel2 go to nivel3 when they have no children, or to
                ' sonDelNivel3_y_modulo when they do, and the same check sends the children of
                ' that list back into listaHijos_Nivel3As_Nivel2. Example: root 1 → A → B → C → D.
                ' A is in nivel2 and B is queued. In round one, C has a child, so it is queued,
                ' and D has none, so it goes to nivel3. Nothing is queued back, so the loop stops
                ' with nivel3 = {D}. Parent links must form a tree; a cycle would keep nodes being
                ' queued.
                Do
                    For Each Nivel2_que_tieneHijos In listaHijos_Nivel3As_Nivel2
                        Dim idNivel3 As Integer = Nivel2_que_tieneHijos.Item1
                        Dim optionNivel3 As String = Nivel2_que_tieneHijos.Item2
                        Dim modulo3 As String = Nivel2_que_tieneHijos.Item3
                        'AQUI DEBE BUSCAR SI EL NIVEL3 TIENE HIJOS
                        Dim TieneHijos As Boolean = False
                        For Each HIJO As DataRow In dtMenuGeneral.Rows
                            'Capturo todos los nodeos con IDPARENT00 = MODULO.ID 
                            Dim idPadreHijo As Integer = Convert.ToInt32(HIJO("IDPADRE00"))

                            If idPadreHijo = idNivel3 Then

                                Dim opcionNivel4 As String
                                Dim idhijoN4 As Integer
                                TieneHijos = True
                                idhijoN4 = Convert.ToInt32(HIJO("ID"))
                                opcionNivel4 = HIJO("OPCION00").ToString()
                                Dim nombremodulo As String = seccion_Modulo
                                'Si el hijo no tiene hijos va a nivel3, si los tiene se revisa en el siguiente nivel
                                If Not dtMenuGeneral.AsEnumerable().Any(Function(r)
                                                                            Return Convert.ToInt32(r("IDPADRE00")) = idhijoN4
                                                                        End Function) Then
                                    nivel3.Add((idhijoN4, opcionNivel4, nombremodulo))
                                Else
                                    sonDelNivel3_y_modulo.Add((idhijoN4, opcionNivel4, nombremodulo))
                                End If
                            End If
                        Next

                        'AQUI EVALUA SI; El nodo no tiene hijos, añádelo a nivel3
                        If TieneHijos = False Then
                            nivel3.Add((idNivel3, optionNivel3, modulo3))
                        End If
                    Next


                    ' The list is emptied after its pass and then reused below to hold level-5 nodes
                    ' that have children. Those nodes are walked by the loop over this list in the
                    ' next round, under the same module.
                    listaHijos_Nivel3As_Nivel2.Clear()


                    ' Nodes here were queued only because a child of theirs was found, so each
                    ' yields children; leaves go to nivel3 and branches return to the other list.
                    For Each Nivel3_que_tieneHijos In sonDelNivel3_y_modulo
                        Dim idNivel4 As Integer = Nivel3_que_tieneHijos.Item1
                        Dim optionNivel4 As String = Nivel3_que_tieneHijos.Item2
                        Dim modulo4 As String = Nivel3_que_tieneHijos.Item3

                        'AQUI DEBE BUSCAR SI EL NIVEL4 TIENE HIJOS
                        Dim TieneHijos As Boolean = False

                        For Each HIJO As DataRow In dtMenuGeneral.Rows
                            'Capturo todos los nodeos con IDPARENT00 = MODULO.ID 
                            Dim idPadreHijo As Integer = Convert.ToInt32(HIJO("IDPADRE00"))

                            If idPadreHijo = idNivel4 Then

                                Dim opcionNivel5 As String
                                Dim idhijoN5 As Integer
                                TieneHijos = True
                                idhijoN5 = Convert.ToInt32(HIJO("ID"))
                                opcionNivel5 = HIJO("OPCION00").ToString()
                                Dim nombremodulo As String = seccion_Modulo
                                ' Verificar si el nodo tiene hijos comparando el IDPADRE00 del nieto con el ID del nodo padre
                                If Not dtMenuGeneral.AsEnumerable().Any(Function(r)
                                                                            Return Convert.ToInt32(r("IDPADRE00")) = idhijoN5
                                                                        End Function) Then
                                    nivel3.Add((idhijoN5, opcionNivel5, nombremodulo))  ' No tiene hijos, agregar al nivel original
                                Else
                                    listaHijos_Nivel3As_Nivel2.Add((idhijoN5, opcionNivel5, nombremodulo))
                                    ' Tiene hijos, moverlo al siguiente nivel
                                End If

                            End If

                        Next

                        'AQUI EVALUA SI; El nodo no tiene hijos, añádelo a nivel3
                        If TieneHijos = False Then
                            nivel3.Add((idNivel4, optionNivel4, modulo4))

                        End If

                    Next
                    ' Emptied so the next round only walks nodes queued during this one.
                    sonDelNivel3_y_modulo.Clear()
                Loop While listaHijos_Nivel3As_Nivel2.Count > 0

                'Eliminar duplicados por ID conservando el primero
                nivel3 = nivel3.GroupBy(Function(nodo) nodo.Item1).Select(Function(grupo) grupo.First()).ToList()
            Next

            ' Looks up each leaf's full row to pick up CLAVES00, which becomes the main sort key
            ' of the columns.
            For Each Nodo As (Integer, String, String) In nivel3
                Dim idModulo As Integer = Nodo.Item1
                Dim seccion As String = Nodo.Item3

                For Each Menu As DataRow In dtMenuGeneral.Rows
                    If Convert.ToInt32(Menu("ID")) = idModulo Then
                        Dim idOpcion = Convert.ToInt32(Menu("ID"))
                        Dim opcionModulo As String = Menu("OPCION00").ToString()
                        Dim claves As String = Menu("CLAVES00").ToString()
                        ListaOrdenamientodeOpciones.Add((idOpcion, seccion, opcionModulo, claves))
                    End If
                Next
            Next

            ' Orders by CLAVES00 text, then module name, as string comparisons, so a key "A10"
            ' sorts before "A2". Because keys come first, one module's options can end up split
            ' into several runs of columns.
            Me.ListaOrdenamientodeOpciones = ListaOrdenamientodeOpciones.OrderBy(Function(x) x.Item4).ThenBy(Function(x) x.Item2).ToList()

        Catch ex As Exception
            MessageBox.Show("Ocurrió un error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns Object; both callers ignore the result and read
    ''' the field instead. It keeps only permission rows whose ID_ITEM is a sheet column, so
    ''' permissions on parent nodes that are not leaves are dropped.
    ''' </summary>
    Function SelecciondeOpcionesporPermiso()
        Try
            'Solo por las selecionadas del dt usuario con el dt  Menugeneral.
            Dim listaIDSeleccionados = ListaOrdenamientodeOpciones.Select(Function(selecionodos) selecionodos.Item1).ToList()

            'aqui tengo dt usuario todos los dt aparte que contienen id de modulos con sus permisos
            For Each Seleccionados_modulos As DataRow In dtPermisosUsuario.Rows
                If listaIDSeleccionados.Contains(Convert.ToInt32(Seleccionados_modulos("ID_ITEM"))) Then
                    Dim id As Integer = Convert.ToInt32(Seleccionados_modulos("ID_ITEM"))
                    Dim Permiso As Integer = Convert.ToInt32(Seleccionados_modulos("Permiso"))
                    Dim Permiso2 As Integer = Convert.ToInt32(Seleccionados_modulos("Permiso2"))
                    Dim Permiso3 As Integer = Convert.ToInt32(Seleccionados_modulos("Permiso3"))
                    ' Appends without clearing, so rows from a previous user stay unless the
                    ' caller clears the list.
                    listaSelecciondeOpcionesporPermiso.Add((id, Permiso, Permiso2, Permiso3))
                End If

            Next
            Return listaSelecciondeOpcionesporPermiso

        Catch ex As Exception
            MessageBox.Show("Ocurrió un error: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Loads the permission table of one user from the initials, position code and group code. The
    ''' parameter hides the field of the same name. If the fetch fails, dtPermisosUsuario keeps its
    ''' previous table; in the all-users loop that table was already emptied, so the user simply
    ''' gets no marks.
    ''' </summary>
    Private Sub SetPermisosdelUsuario(ByVal usuario As String, ByVal positionCode As String, ByVal groupCode As String)

        m_PermitionBAL = New CLS_MenuPermitions
        'cargar datos temporal
        Try

            dtPermisosUsuario = m_PermitionBAL.GetAllUserPermitionsV2(usuario, positionCode, groupCode)

        Catch ex As Exception
            MessageBox.Show("Error en SetMenuView: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returns True once the file is saved and False after any error that reaches the outer
    ''' handler. Callback events go out as SHOWLOADING, then HIDELOADING, then OPENEXCEL with the
    ''' path on success, or only HIDELOADING on failure.
    ''' </summary>
    Function Exportacion_Modulos_Opciones_Usuarios(ByVal CallBak As CLS_BackgroundCallBack, ByVal filePath As String, Optional ByVal suggestedUser As String = Nothing) As Boolean
        Try
            'Obtenemos la lista de modulos agrupados por sección
            Using workbook As New ClosedXML.Excel.XLWorkbook()

                CallBak.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

                ' Crea una hoja en el archivo Excel
                Dim hb_asoc_title As ClosedXML.Excel.IXLWorksheet = workbook.Worksheets.Add("Permisos de Menu")

                ' Keeps rows 1 and 2 (section and option headers) and column 1 (user names) in
                ' view while scrolling.
                hb_asoc_title.SheetView.Freeze(2, 1)

                Dim permitionBAL As New CLS_MenuPermitions()
                ' The menu table must be set before GetOpcionesModulos, which reads dtMenuGeneral.
                dtMenuGeneral = permitionBAL.GetMenuAll()

                dtUSUARIOS = CLS_USUARIO.GetAllUsuario_()
                'USUARIOS
                GetOpcionesModulos()

                ' Row 1 holds section names, row 2 holds option names, and option columns start at
                ' column 2, since column 1 holds user names.
                Dim c1 As Integer = 1  'Nombres de secciones
                Dim c2 As Integer = 2  'de titulo 2 para insertar las opciones
                Dim c3 As Integer = 2 ' columnas para insertar opciones fijo
                '(Valor_Anterior = nombre de la seccion)
                Dim Valor_Anterior As String = Nothing
                Dim colorearGris As Boolean = True
                Dim Color_Defecto As XLColor = Nothing

                For Each Lista_Opciones In ListaOrdenamientodeOpciones
                    ' A section header and a new fill colour are written only where the section
                    ' differs from the previous column. Example: sorted options (X, a), (X, b),
                    ' (Y, c) give column 2 header X in gray, column 3 no header in gray, and
                    ' column 4 header Y in white.
                    If Not Lista_Opciones.Item2 = Valor_Anterior Then
                        'Si es verdadero colorear gris si es falso blanco
                        If colorearGris Then
                            Color_Defecto = XLColor.FromArgb(194, 194, 194) 'gris
                        Else
                            Color_Defecto = XLColor.FromArgb(255, 255, 255) 'blanco
                        End If
                        'cambiamos colorearGris
                        colorearGris = Not colorearGris
                        hb_asoc_title.Cell(c1, c3).Value = Lista_Opciones.Item2
                        hb_asoc_title.Cell(c1, c3).Style.Fill.BackgroundColor = Color_Defecto
                    End If

                    hb_asoc_title.Cell(c2, c3).Value = Lista_Opciones.Item3
                    hb_asoc_title.Cell(c2, c3).Style.Alignment.SetTextRotation(90)
                    hb_asoc_title.Cell(c2, c3).Style.Fill.BackgroundColor = Color_Defecto
                    ' Pintar toda la columna
                    hb_asoc_title.Column(c3).Style.Fill.BackgroundColor = Color_Defecto
                    'agrega la celda con datos a la lista.
                    lista_de_celdas_insertadas_numero_de_celda.Add((Lista_Opciones.Item1, c2, c3))
                    c3 = c3 + 1

                    Valor_Anterior = Lista_Opciones.Item2
                Next
                'hora el nombre del usuario
                hb_asoc_title.Cell(2, 1).Value = "Usuarios/Menús"
                hb_asoc_title.Cell(2, 1).Style.Font.Bold = True

                ' With a suggested user only row 3 is written, and the jump below skips the
                ' all-users loop.
                If suggestedUser IsNot Nothing Then

                    'IF PARA BUSCAR USUARIOS DE FORMA INDIVIDUAL.
                    Dim mUSUARIO As CLS_USUARIO = CLS_USUARIO.GetUsuaurioByIniciales_(suggestedUser)
                    Dim indice As Integer = 3 ''total cuenta que la fila a ser modificadaes la numero 3
                    mUSUARIO = CLS_USUARIO.GetUsuaurioByIniciales_(suggestedUser)
                    Dim INICIALES As String = mUSUARIO.Iniciales
                    Dim NOMBRE As String = mUSUARIO.Nombre
                    Dim POSICION As String = mUSUARIO.PositionCode
                    Dim DEPARTAMENTO As String = mUSUARIO.GroupCode

                    ' Permissions must be loaded before SelecciondeOpcionesporPermiso filters
                    ' them.
                    SetPermisosdelUsuario(mUSUARIO.Iniciales, mUSUARIO.PositionCode, mUSUARIO.GroupCode)
                    SelecciondeOpcionesporPermiso()

                    hb_asoc_title.Cell(3, 1).Value = NOMBRE

                    hb_asoc_title.Column(1).Style.Fill.BackgroundColor = XLColor.FromArgb(255, 255, 255)


                    For Each recuperacion_de_Opciones_Insertar In listaSelecciondeOpcionesporPermiso
                        Dim Recuperando_opciones_seleccionadas_por_usuario_Id_modulo As Integer
                        Recuperando_opciones_seleccionadas_por_usuario_Id_modulo = recuperacion_de_Opciones_Insertar.Item1

                        ' Every ID in the permission list passed the filter against
                        ' ListaOrdenamientodeOpciones, and each of those options recorded a cell
                        ' above, so a matching column is found.
                        Dim celleas_insertada As Object = lista_de_celdas_insertadas_numero_de_celda _
                        .FirstOrDefault(Function(c) c.Item1 = Recuperando_opciones_seleccionadas_por_usuario_Id_modulo)

                        If celleas_insertada IsNot Nothing Then
                            Dim value_1 = recuperacion_de_Opciones_Insertar.Item2
                            Dim value_2 = recuperacion_de_Opciones_Insertar.Item3
                            Dim value_3 = recuperacion_de_Opciones_Insertar.Item4

                            ' Values are the text of the integer permissions, so an X is written
                            ' when any of the three is 1. For example (0, 0, 1) is marked and (2,
                            ' 0, 0) is not.
                            If value_1 = "1" OrElse value_2 = "1" OrElse value_3 = "1" Then
                                ' Obtener la columna desde la tupla
                                Dim columnita As Integer = (celleas_insertada.Item3)

                                hb_asoc_title.Cell(indice, columnita).Value = "X"
                                hb_asoc_title.Cell(indice, columnita).Style.Alignment.Horizontal = ClosedXML.Excel.XLAlignmentHorizontalValues.Right

                            End If
                        Else
                            MessageBox.Show("ID no encontrado: " & Recuperando_opciones_seleccionadas_por_usuario_Id_modulo)
                        End If
                    Next
                    ' Goes straight to the width adjustment and save so the single-user sheet is
                    ' written without the all-users rows.
                    GoTo finishing
                End If


                If dtUSUARIOS IsNot Nothing AndAlso dtUSUARIOS.Rows.Count > 0 Then
                    ' An empty filter with sort "id ASC" returns every user row ordered by the id
                    ' column.
                    Dim usuariosOrdenadosPorId = dtUSUARIOS _
                                                    .Select("", "id ASC")

                    ' User rows start at 3, just under the two frozen header rows.
                    Dim fila = 3 ''total cuenta que la fila a ser modificadaes la numero 3
                    For Each filaUsuario As DataRow In usuariosOrdenadosPorId

                        ' Checked for each row; if the column is missing, no user row is written
                        ' and the sheet keeps only headers.
                        If dtUSUARIOS.Columns.Contains("inicpw") Then
                            usuario = filaUsuario("inicpw").ToString()
                            ' The user is resolved again by initials to get the name, position and
                            ' group that the permission fetch needs.
                            mUSUARIO = CLS_USUARIO.GetUsuaurioByIniciales_(usuario)

                            Dim INICIALES As String = mUSUARIO.Iniciales
                            Dim NOMBRE As String = mUSUARIO.Nombre
                            Dim POSICION As String = mUSUARIO.PositionCode
                            Dim DEPARTAMENTO As String = mUSUARIO.GroupCode

                            'CARGAR permiso traido con sus respectivos id de modulo (ID) 
                            SetPermisosdelUsuario(mUSUARIO.Iniciales, mUSUARIO.PositionCode, mUSUARIO.GroupCode)
                            SelecciondeOpcionesporPermiso()

                            hb_asoc_title.Cell(fila, 1).Value = NOMBRE

                            hb_asoc_title.Column(1).Style.Fill.BackgroundColor = XLColor.FromArgb(255, 255, 255)

                            'Por cada opcion permitida al usuario se marca con X la columna de esa opcion en su fila
                            For Each recuperacion_de_Opciones_Insertar In listaSelecciondeOpcionesporPermiso
                                Dim Recuperando_opciones_seleccionadas_por_usuario_Id_modulo As Integer
                                Recuperando_opciones_seleccionadas_por_usuario_Id_modulo = recuperacion_de_Opciones_Insertar.Item1

                                Dim celleas_insertada As Object = lista_de_celdas_insertadas_numero_de_celda _
                                    .FirstOrDefault(Function(c) c.Item1 = Recuperando_opciones_seleccionadas_por_usuario_Id_modulo)

                                If celleas_insertada IsNot Nothing Then
                                    Dim value_1 = recuperacion_de_Opciones_Insertar.Item2
                                    Dim value_2 = recuperacion_de_Opciones_Insertar.Item3
                                    Dim value_3 = recuperacion_de_Opciones_Insertar.Item4

                                    Try
                                        If value_1 = "1" OrElse value_2 = "1" OrElse value_3 = "1" Then
                                            Try
                                                ' Obtener la columna desde la tupla
                                                Dim columnita As Integer = (celleas_insertada.Item3)
                                                hb_asoc_title.Cell(fila, columnita).Value = "X"
                                                hb_asoc_title.Cell(fila, columnita).Style.Alignment.Horizontal = ClosedXML.Excel.XLAlignmentHorizontalValues.Right
                                            Catch ex As Exception
                                                MessageBox.Show("Error al asignar la fila o columna: " & ex.Message)
                                            End Try
                                        End If
                                    Catch ex As Exception
                                        MessageBox.Show("Error al asignar la fila o columna: " & ex.Message)
                                    End Try
                                Else
                                    MessageBox.Show("ID no encontrado: " & Recuperando_opciones_seleccionadas_por_usuario_Id_modulo)
                                End If
                            Next


                            'AQUI DEBE SER EL CIERRE DEL USUARIO.
                            fila = fila + 1

                            ' Liberar los recursos del usuario 
                            dtPermisosUsuario.Clear()
                            listaSelecciondeOpcionesporPermiso.Clear()

                        End If

                    Next
                End If
finishing:
                ' Runs after all values are written so widths fit the final text, including the
                ' rotated headers.
                hb_asoc_title.Columns().AdjustToContents()

                ' The workbook is written inside the Using block, so it is saved before it is
                ' disposed.
                workbook.SaveAs(filePath)
            End Using


            ' Sent after the file is closed, so the receiver can open the saved path.
            CallBak.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
            CallBak.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENEXCEL", .StrValue = filePath})
            Return True


        Catch ex As Exception
            ' Hides the indicator shown at the start so the caller is not left showing loading.
            ' Errors caught inside the helper methods never reach this handler.
            CallBak.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
            MessageBox.Show("Error al crear el archivo Excel: " & ex.Message)
            Return False
        End Try
    End Function


End Class


End Namespace
