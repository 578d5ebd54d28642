using LORVAVEX.PROCNASA;
namespace LORVAVEX.MINETRA.xBook
{
    /// <summary>
    /// Configuración que CommandDispatch copia de GLOBAL.CONFIG antes de correr cada hook.
    /// </summary>
    public static class Mod_Global
    {
        public static CLS_ConfigInfo gConfig;
    }
}
