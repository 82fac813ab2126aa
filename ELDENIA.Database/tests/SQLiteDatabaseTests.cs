/*
 * Checks the IDatabase calls of SQLiteDatabase with xUnit facts. Each instance opens a new
 * temporary database, and the constructor fills table people with two rows. Each test then changes
 * that table and compares the rows, flattened to pipe-joined strings. Apostrophes in the values
 * check that text is stored as given. The last test checks that bad statements give false or null
 * rather than throwing.
 */
using System.Data;
using ELDENIA.Database;

namespace ELDENIA.Database.Tests
{
    // Each test works on a database file of its own, holding the table people with two rows.
    public class SQLiteDatabaseTests
    {
        private static readonly string[] Columns = { "id", "name", "city" };
        /// <summary>
        /// The file is named by a new GUID in the temp directory, and xUnit builds one instance per
        /// test, so no test sees another's rows.
        /// </summary>
        private readonly IDatabase db = new SQLiteDatabase("Data Source=" + Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".db"));

        public SQLiteDatabaseTests()
        {
            Assert.True(db.CreateTable("people", new[] { "id INTEGER PRIMARY KEY", "name TEXT", "city TEXT" }));
            Assert.True(db.Insert("people", Columns, new[] { "1", "O'Neil", "Rome" }));
            Assert.True(db.Insert("people", Columns, new[] { "2", "Ada", "Oslo" }));
        }

        /// <summary>
        /// Joins each row's values with |, so the row 1, O'Neil, Rome becomes 1|O'Neil|Rome and
        /// whole tables compare as string arrays.
        /// </summary>
        private static string[] Rows(DataTable table) =>
            table.Rows.Cast<DataRow>().Select(row => string.Join("|", row.ItemArray)).ToArray();

        [Fact]
        public void CreateTableAndInsertStoreTheRows()
        {
            Assert.Equal(new[] { "1|O'Neil|Rome", "2|Ada|Oslo" }, Rows(db.Select("people")));

            // The caller's values stay as they were, so the same array can be inserted again.
            var values = new[] { "3", "D'Arcy", "Rome" };
            Assert.True(db.Insert("people", Columns, values));
            // Only the key changes, so the second insert adds row 4 instead of repeating key 3.
            values[0] = "4";
            Assert.True(db.Insert("people", Columns, values));
            // Only names of rows with ids above 2 are selected, so both new rows show D'Arcy.
            Assert.Equal(new[] { "D'Arcy", "D'Arcy" }, Rows(db.Select("people", new[] { "name" }, "id > 2")));
        }

        [Fact]
        public void DropTableRemovesTheTable()
        {
            Assert.True(db.DropTable("people"));
            // People was the only table, so sqlite_master lists no tables after the drop.
            Assert.Empty(Rows(db.SelectRaw("SELECT name FROM sqlite_master WHERE type = 'table'")));
        }

        [Fact]
        public void UpdateWithoutWhereChangesEveryRow()
        {
            Assert.True(db.Update("people", new[] { "city" }, new[] { "L'Aquila" }));
            Assert.Equal(new[] { "1|O'Neil|L'Aquila", "2|Ada|L'Aquila" }, Rows(db.Select("people")));
        }

        [Fact]
        public void UpdateWithWhereChangesOnlyMatchingRows()
        {
            var values = new[] { "Ada L", "L'Aquila" };
            Assert.True(db.Update("people", new[] { "name", "city" }, values, "id = 2"));
            Assert.Equal(new[] { "1|O'Neil|Rome", "2|Ada L|L'Aquila" }, Rows(db.Select("people")));

            // The same values again give the same text.
            Assert.True(db.Update("people", new[] { "name", "city" }, values, "id = 1"));
            Assert.Equal(new[] { "1|Ada L|L'Aquila", "2|Ada L|L'Aquila" }, Rows(db.Select("people")));
        }

        [Fact]
        public void InsertOrUpdateInsertsAnAbsentKeyAndUpdatesAPresentOne()
        {
            // Id 3 is absent, so every column is inserted. Id 1 is present, so only its city is
            // replaced.
            Assert.True(db.InsertOrUpdate("people", "id", "3", Columns, new[] { "3", "Bo", "Bern" }));
            Assert.True(db.InsertOrUpdate("people", "id", "1", new[] { "city" }, new[] { "Paris" }));
            Assert.Equal(new[] { "1|O'Neil|Paris", "2|Ada|Oslo", "3|Bo|Bern" }, Rows(db.Select("people")));
        }

        [Fact]
        public void InsertOrUpdateWithWhereUpdatesTheRowsItNames()
        {
            // The key O'Neil exists, yet the update goes to the row the where clause matches, Ada
            // in Oslo, while O'Neil keeps Rome.
            Assert.True(db.InsertOrUpdate("people", "name", "O'Neil", new[] { "city" }, new[] { "Turin" }, "city = 'Oslo'"));
            // Cy is absent, so the full row is inserted, and the where clause plays no part.
            Assert.True(db.InsertOrUpdate("people", "name", "Cy", Columns, new[] { "4", "Cy", "Kyiv" }, "city = 'Oslo'"));
            Assert.Equal(new[] { "1|O'Neil|Rome", "2|Ada|Turin", "4|Cy|Kyiv" }, Rows(db.Select("people")));
        }

        [Fact]
        public void SelectTakesFieldsAndAWhereClause()
        {
            Assert.Equal(new[] { "Rome|O'Neil", "Oslo|Ada" }, Rows(db.Select("people", new[] { "city", "name" })));
            Assert.Equal(new[] { "Ada" }, Rows(db.Select("people", new[] { "name" }, "city = 'Oslo'")));
        }

        [Fact]
        public void SelectRawRunsTheQuery()
        {
            // COUNT(*) gives 2, and MAX compares text, so Rome sorts after Oslo.
            Assert.Equal(new[] { "2|Rome" }, Rows(db.SelectRaw("SELECT COUNT(*), MAX(city) FROM people")));
        }

        [Fact]
        public void DeleteRemovesMatchingRows()
        {
            Assert.True(db.Delete("people", "id = 1"));
            Assert.Equal(new[] { "2|Ada|Oslo" }, Rows(db.Select("people")));
        }

        [Fact]
        public void FailingStatementsReturnFalseOrNull()
        {
            // Each call fails in SQLite: a duplicate table, a missing table, a repeated key 1, an
            // unknown column age, a misspelt SELECT.
            Assert.False(db.CreateTable("people", new[] { "id INTEGER" }));
            Assert.False(db.DropTable("no such"));
            Assert.False(db.Insert("people", Columns, new[] { "1", "Again", "Rome" }));
            Assert.False(db.Update("people", new[] { "age" }, new[] { "3" }));
            Assert.False(db.InsertOrUpdate("missing", "id", "1", Columns, new[] { "1", "A", "B" }));
            Assert.False(db.Delete("missing", "1"));
            Assert.Null(db.Select("missing"));
            Assert.Null(db.SelectRaw("SELEC 1"));
            // Both rows remain, so no failed call changed the table.
            Assert.Equal(2, db.Select("people").Rows.Count);
        }
    }
}
