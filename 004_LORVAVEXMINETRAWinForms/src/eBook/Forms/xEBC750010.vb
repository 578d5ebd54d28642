Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.Forms
    ''' <summary>
    ''' Procesos de una sección de programa (dbBOTONES) para el registro elegido: lista sus botones y ejecuta el elegido con ID_REGISTRO.
    ''' </summary>
    Public Class xEBC750010
        Inherits Form
        ''' <summary>
        ''' Must be set before the form loads, because OnLoad reads its program name, section name
        ''' and IdConfiguracion.
        ''' </summary>
        Public Property ProcessInfo As CLS_ButtonInfo
        ''' <summary>
        ''' Controls only whether the information group is visible. The width adjustment runs either
        ''' way.
        ''' </summary>
        Public Property ShowGeneralInfoGroup As Boolean
        Private lstBotones As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Nombre"}

        Protected Overrides Sub OnLoad(e As EventArgs)
            Text = "Procesos"
            Dim grpGeneral As New GroupBox With {.Text = "Información general", .Dock = DockStyle.Top, .Height = 45, .Visible = ShowGeneralInfoGroup}
            Dim lblGeneral As New Label With {.Dock = DockStyle.Fill, .Text = String.Format("Programa: {0}   Sección: {1}   Registro: {2}", ProcessInfo.ProgramName, ProcessInfo.ProgramSectionName, ProcessInfo.IdConfiguracion)}
            grpGeneral.Controls.Add(lblGeneral)
            ' La ventana se ensancha hasta que la línea de información se ve completa.
            Width = Math.Max(Width, lblGeneral.PreferredWidth + Width - ClientSize.Width + 20)
            Dim btnEjecutar As New Button With {.Text = "Ejecutar", .Dock = DockStyle.Bottom}
            AddHandler btnEjecutar.Click, AddressOf Ejecutar
            ' Docking works in reverse z-order. lstBotones is added first, so it is docked last,
            ' and Fill takes the space left between the top group and the bottom button.
            Controls.AddRange(New Control() {lstBotones, grpGeneral, btnEjecutar})
            ' Lists this program section's buttons in Id order, showing their Nombre column.
            lstBotones.DataSource = SqlHelper.ExecuteDatatable("SELECT * FROM dbBOTONES WHERE Programa = @Programa AND Seccion = @Seccion ORDER BY Id", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                New SqlParameter("@Programa", ProcessInfo.ProgramName), New SqlParameter("@Seccion", ProcessInfo.ProgramSectionName))
            MyBase.OnLoad(e)
        End Sub

        Private Sub Ejecutar(sender As Object, e As EventArgs)
            ' SelectedItem is a DataRowView because the list is bound to a DataTable. With nothing
            ' selected, the click does nothing.
            Dim Row As DataRowView = lstBotones.SelectedItem
            If Row Is Nothing Then Return
            Dim Boton As New CLS_ButtonInfo With {.ProcessType = Row("Tipo"), .ExeFullPath = Row("RutaExe").ToString, .ExeParameters = Row("ParametrosExe").ToString,
                .MinetraOptionType = Row("TipoElemento"), .OptionTypeId = Row("IdElemento"), .MinetraParameters = Row("ParametrosMinetra").ToString}
            ' The chosen row's columns become a CLS_ButtonInfo. The form's record id is passed as
            ' ID_REGISTRO.
            Call New CLS_Process().ExecuteProcess(Boton, New Hashtable From {{"ID_REGISTRO", ProcessInfo.IdConfiguracion}})
        End Sub
    End Class
End Namespace
