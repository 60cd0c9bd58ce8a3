namespace EDOKALLBL
{
    /// <summary>
    /// Interface für allgemeine Datenbankfunktionen
    /// </summary>
    public interface ICommonDBAccess
    {
        /// <summary>
        /// Write methods report only success or failure; no error detail comes back.
        /// </summary>
        bool Insert();
        bool Update();
        bool Delete();
        System.Data.DataTable SelectOne();
        System.Data.DataTable SelectAll();
    }
}
