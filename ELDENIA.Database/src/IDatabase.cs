/*
 * Declares table operations driven by string table names, field lists and SQL WHERE text: schema
 * changes and writes report success as a bool, while reads return their rows as a DataTable.
 */
using System.Data;

namespace ELDENIA.Database
{
    public interface IDatabase
    {
        bool CreateTable(string table, string[] fields);
        bool DropTable(string table);
        bool Insert(string table, string[] fields, string[] values);
        bool Update(string table, string[] fields, string[] values);
        bool Update(string table, string[] fields, string[] values, string where);
        /// <summary>
        /// Fields and values pair up by index; the keyField and keyValue match decides between an
        /// update and an insert.
        /// </summary>
        bool InsertOrUpdate(string table, string keyField, string keyValue, string[] fields, string[] values);
        bool InsertOrUpdate(string table, string keyField, string keyValue, string[] fields, string[] values, string where);
        DataTable Select(string table);
        DataTable Select(string table, string[] fields);
        DataTable Select(string table, string[] fields, string where);
        DataTable SelectRaw(string query);
        bool Delete(string table, string where);
    }
}
