/*
 * Runs a short demo against the SQLite file named on the command line. It recreates table people,
 * upserts three rows by id, changes one city by key and one name through a where clause, deletes a
 * row and prints each remaining row.
 */
using System;
using System.Data;
using ELDENIA.Database;

// Usage: dotnet run --project ELDENIA.Database/example -- PATH.db
if (args.Length != 1)
{
    Console.Error.WriteLine("usage: ELDENIADatabase.Example DATABASE_FILE");
    return 1;
}

IDatabase db = new SQLiteDatabase("Data Source=" + args[0]);
string[] fields = { "id", "name", "city" };

// The result is ignored, so on a new file, where there is no table to drop, the run carries on.
db.DropTable("people");
db.CreateTable("people", new[] { "id INTEGER PRIMARY KEY", "name TEXT", "city TEXT" });
db.InsertOrUpdate("people", "id", "1", fields, new[] { "1", "Ada", "Oslo" });
db.InsertOrUpdate("people", "id", "2", fields, new[] { "2", "Bo", "Bern" });
db.InsertOrUpdate("people", "id", "3", fields, new[] { "3", "Cy", "Kyiv" });
// Id 1 is already present, so only its city changes.
db.InsertOrUpdate("people", "id", "1", new[] { "city" }, new[] { "Paris" });
db.Update("people", new[] { "name" }, new[] { "Bo B" }, "id = 2");
db.Delete("people", "id = 3");

foreach (DataRow row in db.Select("people").Rows)
{
    Console.WriteLine(string.Join(" | ", row.ItemArray));
}
return 0;
