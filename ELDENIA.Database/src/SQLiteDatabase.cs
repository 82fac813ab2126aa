using System;
using System.Data;
using System.Data.SQLite;

namespace ELDENIA.Database
{
    public class SQLiteDatabase : IDatabase
    {
        protected string connectionString;

        public SQLiteDatabase(string connectionString)
        {
            this.connectionString = connectionString;
        }

        /**
         * Create a table
         * 
         * @param table string Table name
         * 
         * @param fields string[] List of fields e.g. id INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, first_name VARCHAR(20), last_name VARCHAR(30), email VARCHAR(30), password VARCHAR(32)
         */
        public bool CreateTable(string table, string[] fields)
        {
            try
            {
                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("CREATE TABLE {0} ( {1} )", table, string.Join(",", fields)), con);

                con.Open();
                cmd.ExecuteNonQuery();
                con.Close();

                cmd.Dispose();
                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }

        }


        /**
          * Drops a table
          * 
          * @param table string Table name
          */
        public bool DropTable(string table)
        {
            try
            {
                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("DROP TABLE IF EXISTS {0}", table), con);

                con.Open();
                cmd.ExecuteNonQuery();
                con.Close();

                cmd.Dispose();
                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }


        /**
         * Insert some fields and values into a table
         * 
         * @param table string Table name
         * 
         * @param fields string[] List of fields e.g. first_name, last_name, email, password
         * 
         * @param values string[] List of values matching the fields
         */
        public bool Insert(string table, string[] fields, string[] values)
        {
            try
            {
                string valuesString = "";

                // Escapes SQL injection characters
                for (int i = 0; i < values.Length; i++)
                {
                    string value = values[i].Replace("'", "''");
                    valuesString += String.Format("'{0}',", value);
                }
                valuesString = valuesString.Substring(0, valuesString.Length - 1);

                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("INSERT INTO {0} ( {1} ) VALUES ( {2} )", table, string.Join(",", fields), valuesString), con);

                con.Open();
                cmd.ExecuteNonQuery();
                con.Close();

                cmd.Dispose();
                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }

        /**
         * Update fields with their corresponding values in a table
         * 
         * @param table string Table name
         * 
         * @param fields string[] List of fields e.g. first_name, last_name, email, password
         * 
         * @param values string[] List of values matching the fields
         * 
         * 
         * Warning: This will update every record in the table. To only update certain records, use the overloaded Update method which you can specify a WHERE string.
         */
        public bool Update(string table, string[] fields, string[] values)
        {
            return Update(table, fields, values, "1");
        }

        /**
        * Update fields with their corresponding values in a table with a WHERE clause
        * 
        * @param table string Table name
        * 
        * @param fields string[] List of fields e.g. first_name, last_name, email, password
        * 
        * @param values string[] List of values matching the fields
        * 
        * @param where string SQL WHERE clause
        * 
        */
        public bool Update(string table, string[] fields, string[] values, string where)
        {
            try
            {
                string valuesString = "";

                // Escapes SQL injection characters
                for (int i = 0; i < fields.Length; i++)
                {
                    string value = values[i].Replace("'", "''");
                    valuesString += fields[i] + "= '" + value + "',";
                }
                valuesString = valuesString.Substring(0, valuesString.Length - 1);

                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("UPDATE {0} SET {1} WHERE {2}", table, valuesString, where), con);

                con.Open();
                cmd.ExecuteNonQuery();
                con.Close();

                cmd.Dispose();
                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }

        /**
        * Insert or update fields with their corresponding values in a table depending on if the key field matches with its keyValue
        * 
        * @param table string Table name
        * 
        * @param keyField string Key field used to differentiate INSERT and UPDATE e.g. id
        * 
        * @param keyValue string Value of key field used to differentiate INSERT and UPDATE e.g. 1234343
        * 
        * @param fields string[] List of fields e.g. first_name, last_name, email, password
        * 
        * @param values string[] List of values matching the fields
        * 
        * 
        */
        public bool InsertOrUpdate(string table, string keyField, string keyValue, string[] fields, string[] values)
        {
            return InsertOrUpdate(table, keyField, keyValue, fields, values, string.Format("{0} = '{1}'", keyField, (keyValue ?? "").Replace("'", "''")));
        }

        /**
         * Insert or update fields with their corresponding values in a table depending on if the key field matches with its keyValue
         * 
         * @param table string Table name
         * 
         * @param keyField string Key field used to differentiate INSERT and UPDATE e.g. id
         * 
         * @param keyValue string Value of key field used to differentiate INSERT and UPDATE e.g. 1234343
         * 
         * @param fields string[] List of fields e.g. first_name, last_name, email, password
         * 
         * @param values string[] List of values matching the fields
         * 
         * @param where string SQL WHERE clause used for the update
         * 
         * Warning: The select statement may return multiple records. Only use this if you're certain the first column of the first row will bring back
         * a unique result.
         * 
         * 
         */
        public bool InsertOrUpdate(string table, string keyField, string keyValue, string[] fields, string[] values, string where)
        {
            try
            {
                DataTable rows = Select(table, new string[] { keyField }, string.Format("{0} = '{1}'", keyField, (keyValue ?? "").Replace("'", "''")));

                if (rows == null)
                {
                    return false;
                }

                if (rows.Rows.Count > 0)
                {
                    return Update(table, fields, values, where);
                }
                else
                {
                    return Insert(table, fields, values);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }

        }


        /**
          * Get all the records from a table
          * 
          * @param table string Table name
         */
        public DataTable Select(string table)
        {
            return Select(table, new string[] { "*" }, "1");
        }

        /**
         * Get all the records from a table with particular fields
         * 
         * @param table string Table name
         * 
         * @param fields string[] List of fields e.g. first_name, last_name, email, password
         */
        public DataTable Select(string table, string[] fields)
        {
            return Select(table, fields, "1");
        }

        /**
        * Get the records from a table with particular fields matching a WHERE clause
        * 
        * @param table string Table name
        * 
        * @param fields string[] List of fields e.g. first_name, last_name, email, password
        * 
        * @param where string SQL WHERE clause
       */
        public DataTable Select(string table, string[] fields, string where)
        {
            DataTable rows = null;

            try
            {
                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("SELECT {1} FROM {0} WHERE {2}", table, string.Join(",", fields), where), con);

                con.Open();
                using var reader = cmd.ExecuteReader();
                rows = new DataTable();
                rows.Load(reader);

                con.Close();
                reader.Close();
                cmd.Dispose();

                return rows;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return null;
            }
        }


        /**
        * Perform a raw SQL query e.g. SELECT * FROM table
        * 
        * @param query string SQL query
        */
        public DataTable SelectRaw(string query)
        {
            DataTable rows = null;

            try
            {
                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(query, con);

                con.Open();
                using var reader = cmd.ExecuteReader();
                rows = new DataTable();
                rows.Load(reader);

                reader.Close();
                con.Close();
                cmd.Dispose();

                return rows;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return null;
            }
        }


        /**
        * Deletes entries in a table
        * 
        * @param table string Table name
        * 
        * @param where string SQL WHERE clause
        */
        public bool Delete(string table, string where)
        {
            try
            {
                using var con = new SQLiteConnection(connectionString);
                using var cmd = new SQLiteCommand(String.Format("DELETE FROM {0} WHERE {1}", table, where), con);

                con.Open();
                cmd.ExecuteNonQuery();
                con.Close();

                cmd.Dispose();

                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }
    }

}
