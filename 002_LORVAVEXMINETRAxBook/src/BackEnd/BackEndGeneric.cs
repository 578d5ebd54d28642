using System.Data;
using System.Data.SqlClient;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.DataAccess;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
namespace LORVAVEX.MINETRA.BackEnd
{
    /// <summary>
    /// Lectura de los books del sistema (GLOBAL.CONFIG.SystemConnectionString) por su registro en dbBLOQUES.
    /// </summary>
    public class BackEndGeneric
    {
        public BackEndGeneric(object AppManager)
        {
        }

        /// <summary>
        /// Los renglones vivos (NUM_DOC > 0) del book que cumplen el filtro; los valores del filtro van como parámetros.
        /// </summary>
        public DataTable GetCatalogData(string Book, string Filter, params SqlParameter[] Parameters)
        {
            string Sql = string.Format("select * from {0} where NUM_DOC > 0 and ({1})", Functions.GetHeaderTableName(Book), Filter);
            return SqlHelper.ExecuteDatatable(Sql, GLOBAL.CONFIG.SystemConnectionString, Parameters);
        }
    }
}
