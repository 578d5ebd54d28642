''' <summary>
''' Carga un ensamblado externo y ejecuta su opción: el primer tipo público con ExecuteOption(String, String).
''' </summary>
Public Class CLS_AssemblyManager
    ''' <summary>
    ''' Set by LoadAssembly and cleared by UnloadAssembly; ExecuteOption reads it, so LoadAssembly
    ''' must run first.
    ''' </summary>
    Private mAssembly As Reflection.Assembly
    Public ReadOnly Property AssemblyFileInfo As FileInfo

    Public ReadOnly Property AssemblyIsLoaded As Boolean
        Get
            Return mAssembly IsNot Nothing
        End Get
    End Property

    Public Sub LoadAssembly(Path As String)
        _AssemblyFileInfo = New FileInfo(Path)
        mAssembly = Reflection.Assembly.LoadFrom(AssemblyFileInfo.FullName)
    End Sub

    Public Sub UnloadAssembly()
        mAssembly = Nothing
        _AssemblyFileInfo = Nothing
    End Sub

    Public Function ExecuteOption(OptionName As String, Parameters As String) As Object
        For Each Tipo In mAssembly.GetExportedTypes()
            Dim Metodo = Tipo.GetMethod("ExecuteOption", New Type() {GetType(String), GetType(String)})
            ' The first exported type, in GetExportedTypes order, that has a public
            ' ExecuteOption(String, String) is used. Instance methods need a public parameterless
            ' constructor, and exceptions from the invoked method arrive wrapped in
            ' TargetInvocationException.
            If Metodo IsNot Nothing Then Return Metodo.Invoke(If(Metodo.IsStatic, Nothing, Activator.CreateInstance(Tipo)), New Object() {OptionName, Parameters})
        Next
        Throw New Exception("CLS_AssemblyManager.ExecuteOption: El ensamblado " & AssemblyFileInfo.Name & " no tiene ExecuteOption.")
    End Function
End Class
