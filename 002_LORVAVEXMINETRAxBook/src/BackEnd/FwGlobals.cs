namespace LORVAVEX.MINETRA.BackEnd
{
    /// <summary>
    /// Objetos globales del anfitrión de eBook: su administrador de la aplicación, que recibe BackEndGeneric.
    /// </summary>
    public static class FwGlobals
    {
        public static object g_objAppManager;
    }
}
