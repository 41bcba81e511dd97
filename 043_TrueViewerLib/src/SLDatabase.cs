/*
 * Stores parsed projects and their cost-object elements in a local SQLite file, and answers tag,
 * full-text and listing queries over them. Each public method except CreateDB gets a fresh
 * connection from GetConnection and closes it again in a finally block. GetConnection builds the
 * schema with CreateDB when the file is missing. AddProject writes one tpProject row, then hands
 * element batches to InsertDataInTrans, which fills tpCostObjects, the data full-text table, tags
 * and tagLookup, linking them with last_insert_rowid values read on the same connection. SearchDB
 * and FTSearchDB read back through those links, and ClearDatabase empties tables and deletes the
 * file so the next call recreates it.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Text;
using TrueViewerDomain;
using Microsoft.Win32;

namespace TrueViewerLib
{
    /// <summary>
    /// No connection or path is kept in fields; the database location is worked out again through
    /// GetDBDirectory on every call, so each method stands alone.
    /// </summary>
    public class SLDatabase : IDatabase
    {
        /// <summary>
        /// The project row is inserted and committed in its own transaction, and its rowid becomes
        /// the projectid of every cost object. Element batches then commit separately, so a failure
        /// in a later batch leaves the project row and earlier batches in place.
        /// </summary>
        public void AddProject(TPProject proj, PbsElementList eList)
        {
            SQLiteConnection con = null;
            try
            {
                con = GetConnection();
                con.Open();
                String cmdText = "INSERT INTO tpProject (name, path, extension, version, lastMod) values(@Name, @Path, @Extension, @Version, @LastMod)";
                long rowId = 0;
                using (SQLiteCommand cmd = new SQLiteCommand(cmdText, con))
                {
                    cmd.Parameters.AddWithValue("@Name", proj.Name);
                    cmd.Parameters.AddWithValue("@Path", proj.Path);
                    cmd.Parameters.AddWithValue("@Extension", proj.Extension);
                    cmd.Parameters.AddWithValue("@Version", proj.Version);
                    cmd.Parameters.AddWithValue("@LastMod", proj.LastMod);
                    using (SQLiteTransaction tran = con.BeginTransaction())
                    {
                        cmd.ExecuteNonQuery();
                        // last_insert_rowid is per connection, so it must run on con straight
                        // after the insert to return the new projectid; the loop keeps the value
                        // of the single row returned.
                        SQLiteDataReader r = new SQLiteCommand("SELECT last_insert_rowId()", con).ExecuteReader();
                        while (r.Read())
                        {
                            rowId = (Int64)r[0];
                        }
                        tran.Commit();
                    }
                }

                // Batches are bounded by the summed GetElementLenght of their elements, not by how
                // many elements they hold.
                int batchSize = 1000000;
                int startNRecord = 0;
                bool keepGoing = eList.eleList.Count() > 0;
                // When eList.eleList is empty, keepGoing starts false and no batch is written.
                while (keepGoing)
                {
                    List<PbsElement> pbsList = new List<PbsElement>();
                    int bufLen = 0;
                    // With lengths 600000, 500000 and 200000: at i=1 the sum is 1100000, which
                    // exceeds 1000000, so elements 0 and 1 go in one batch. At i=2 the sum is
                    // 200000, but i is the last index, so element 2 goes alone. The element that
                    // crosses the limit stays in the batch it overflows.
                    for (int i = startNRecord; i < eList.eleList.Count(); i++)
                    {
                        bufLen += eList.eleList[i].GetElementLenght();
                        pbsList.Add(eList.eleList[i]);
                        // Reaching the last index always flushes, so the for loop covers every
                        // element in one pass and sets keepGoing false; for a non-empty list the
                        // while body therefore runs once.
                        if (bufLen > batchSize || i == eList.eleList.Count() - 1)
                        {
                            InsertDataInTrans(con, pbsList, rowId);
                            bufLen = 0;
                            // The list can be reused here because InsertDataInTrans has already
                            // written and committed its contents.
                            pbsList.Clear();
                            startNRecord = i + 1;
                            if (i >= eList.eleList.Count() - 1)
                            {
                                keepGoing = false;

                            }
                        }
                    }
                }
                return;
            }
            finally
            {
                // Runs on success and on exception alike, so the connection's hold on the database
                // file is released either way.
                if (con != null)
                    con.Close();
            }
            ;
        }

        /// <summary>
        /// Returns the distinct names of projects that own a cost object linked through tagLookup
        /// to a tag equal to the upper-cased sVal; the join goes tags, tagLookup, tpCostObjects,
        /// tpProject.
        /// </summary>
        public List<string> SearchDB(string sVal)
        {
            SQLiteConnection con = null;
            List<string> ret = new List<string>();
            try
            {
                con = GetConnection();
                con.Open();
                string cmdText = "SELECT a.Name FROM tpProject a, tpCostObjects b, tags c, tagLookup d WHERE c.tag = @Tag AND d.tagId = c.tagId AND b.coId = d.coId AND b.projectId = a.projectId";
                using (SQLiteCommand cmd = new SQLiteCommand(cmdText, con))
                {
                    // Only the search value is upper-cased; it is compared with stored tags by an
                    // ordinary = on text.
                    cmd.Parameters.AddWithValue("@Tag", sVal.ToUpper());
                    using (SQLiteTransaction tran = con.BeginTransaction())
                    {
                        SQLiteDataReader r = cmd.ExecuteReader();

                        while (r.Read())
                        {
                            // Several cost objects in one project can carry the same tag, so a
                            // name already collected is skipped.
                            if (ret.Contains(r[0]) == false)
                                ret.Add(r[0].ToString());
                        }
                        tran.Commit();
                    }
                }

                return ret;
            }
            catch (Exception x)
            {
                x.ToString();
                // throw; rethrows the same exception with its original stack trace; the ToString
                // result is discarded.
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Works in two phases. First, every term in vals runs as a full-text MATCH and the
        /// matching ids are merged without repeats. Then each id is looked up in tpCostObjects
        /// joined to tpProject, building one SearchResults per row. An empty vals list returns an
        /// empty list.
        /// </summary>
        public List<SearchResults> FTSearchDB(List<string> vals)
        {
            SQLiteConnection con = null;
            List<SearchResults> ret = new List<SearchResults>();
            List<string> coList = new List<string>();
            try
            {
                con = GetConnection();
                con.Open();

                string sql = "SELECT b.projectid, b.name, b.path, a.costobjectorder, a.name, b.version, b.extension FROM tpCostObjects as a, tpProject as b WHERE a.coId = @CoId AND a.projectid = b.projectid";

                foreach (string sVal in vals)
                {
                    // Each term is passed whole as an FTS4 query string, so FTS query syntax
                    // inside it takes effect. SELECT * returns id then body, so r[0] is the
                    // cost-object id stored by InsertDataInTrans.
                    using (SQLiteCommand cmd = new SQLiteCommand("SELECT *  FROM data  WHERE data MATCH @Match", con))
                    {
                        cmd.Parameters.AddWithValue("@Match", sVal);
                        using (SQLiteTransaction tran = con.BeginTransaction())
                        {
                            SQLiteDataReader r = cmd.ExecuteReader();

                            while (r.Read())
                            {
                                // An id found by more than one term is kept once, so a cost object
                                // gives one result even when several terms match it.
                                if (coList.Contains(r[0].ToString()) == false)
                                    coList.Add(r[0].ToString());
                            }

                            tran.Commit();
                        }
                    }
                }

                foreach (string co in coList)
                {
                    using (SQLiteCommand cmd = new SQLiteCommand(sql, con))
                    {
                        cmd.Parameters.AddWithValue("@CoId", co);

                        using (SQLiteTransaction tran = con.BeginTransaction())
                        {
                            SQLiteDataReader r = cmd.ExecuteReader();

                            while (r.Read())
                            {
                                SearchResults s = new SearchResults();
                                // co is the id text collected in the first phase, turned back into
                                // an integer here.
                                s.COId = Convert.ToInt32(co);
                                s.ProjectId = Convert.ToInt32(r[0]);
                                s.ProjectName = r[1].ToString();
                                // The project name is appended to its stored directory, so path
                                // "dir" and name "proj" give "dir\proj".
                                s.ProjectPath = r[2].ToString() + "\\" + s.ProjectName;
                                s.Order = Convert.ToInt32(r[3]);
                                s.COName = r[4].ToString();
                                s.ProjectVersion = r[5].ToString();
                                s.ProjectExtension = r[6].ToString();
                                ret.Add(s);
                            }
                            tran.Commit();
                        }
                    }
                }


                return ret;
            }
            catch (Exception x)
            {
                x.ToString();
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Writes four tables to a text file in this order: tpProject, tpCostObjects, tags and
        /// tagLookup. Each section starts with the table name on its own line, followed by one line
        /// per row in the ORDER BY order. The data full-text table is not written. A null or empty
        /// fileName falls back to a fixed default file.
        /// </summary>
        public void DumpDatabase(String fileName)
        {
            SQLiteConnection con = null;
            try
            {
                if (String.IsNullOrEmpty(fileName))
                    fileName = "c:\\tpbucketDUmp.csv";

                StreamWriter sw = new StreamWriter(fileName, false);

                con = GetConnection();
                con.Open();
                SQLiteDataReader r = new SQLiteCommand("Select * from tpProject order by projectid", con).ExecuteReader();
                sw.WriteLine("tpProject");
                // Every field is wrapped in double quotes and the fields are joined by commas, so
                // a row (1, A) becomes "1","A". Field text is written as it comes from the reader.
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tpCostObjects");
                // Reassigning r opens a new reader on the same connection for the next table.
                r = new SQLiteCommand("Select * from tpCostObjects order by projectId, coId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tags");
                r = new SQLiteCommand("Select * from tags order by tagId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tagLookup");
                r = new SQLiteCommand("Select * from tagLookup order by coId, tagId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }


                // Flush and Close push the buffered text to the file before the connection is
                // closed.
                sw.Flush();
                sw.Close();

            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Produces the same file as DumpDatabase; the statements and formatting are identical.
        /// </summary>
        public void DumpDatabaseOrig(String fileName)
        {
            SQLiteConnection con = null;
            try
            {
                if (String.IsNullOrEmpty(fileName))
                    fileName = "c:\\tpbucketDUmp.csv";

                StreamWriter sw = new StreamWriter(fileName, false);

                con = GetConnection();
                con.Open();
                SQLiteDataReader r = new SQLiteCommand("Select * from tpProject order by projectid", con).ExecuteReader();
                sw.WriteLine("tpProject");
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tpCostObjects");
                r = new SQLiteCommand("Select * from tpCostObjects order by projectId, coId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tags");
                r = new SQLiteCommand("Select * from tags order by tagId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }

                sw.WriteLine("tagLookup");
                r = new SQLiteCommand("Select * from tagLookup order by coId, tagId", con).ExecuteReader();
                while (r.Read())
                {
                    StringBuilder buf = null;
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        if (buf == null)
                        {
                            buf = new StringBuilder();
                            buf.Append("\"");
                        }
                        else
                            buf.Append(",\"");

                        buf.Append(r[i]);
                        buf.Append("\"");
                    }
                    sw.WriteLine(buf.ToString());
                }


                sw.Flush();
                sw.Close();

            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Lists each distinct (path, name, extension) stored in tpProject. When one file is stored
        /// with several versions, the version kept is that of whichever matching row is read first;
        /// the query has no ORDER BY.
        /// </summary>
        public List<DirFileElement> GetFileList()
        {
            SQLiteConnection con = null;
            List<DirFileElement> ret = new List<DirFileElement>();
            try
            {
                con = GetConnection();
                con.Open();
                string cmdText = String.Format("SELECT path, name, extension, version FROM tpProject");

                using (SQLiteCommand cmd = new SQLiteCommand(cmdText, con))
                {
                    using (SQLiteTransaction tran = con.BeginTransaction())
                    {
                        SQLiteDataReader r = cmd.ExecuteReader();

                        while (r.Read())
                        {
                            String path = r[0].ToString();
                            String fileName = r[1].ToString();
                            String ext = r[2].ToString();
                            string ver = r[3].ToString();

                            // The duplicate check scans the whole result list for every row, so
                            // cost grows with the square of the row count. Rows (p, a, x, v1) then
                            // (p, a, x, v2) give one element with v1.
                            if (ret.Where(z => z.FileName == fileName && z.Path == path && z.Extension == ext).Count() == 0)
                            {
                                DirFileElement fe = new DirFileElement(path, fileName, ext, ver);
                                ret.Add(fe);
                            }
                        }
                        tran.Commit();
                    }
                }

                return ret;
            }
            catch (Exception x)
            {
                x.ToString();
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Returns the distinct path and extension pairs stored for projects whose name equals
        /// fileName. Each element carries the requested fileName and the version of the first
        /// matching row read.
        /// </summary>
        public List<DirFileElement> GetPaths(string fileName)
        {
            SQLiteConnection con = null;
            List<DirFileElement> ret = new List<DirFileElement>();
            try
            {
                con = GetConnection();
                con.Open();
                string cmdText = String.Format("SELECT path, name, extension, version FROM tpProject WHERE name = @Name");

                using (SQLiteCommand cmd = new SQLiteCommand(cmdText, con))
                {
                    cmd.Parameters.AddWithValue("@Name", fileName);
                    using (SQLiteTransaction tran = con.BeginTransaction())
                    {
                        SQLiteDataReader r = cmd.ExecuteReader();

                        while (r.Read())
                        {
                            String path = r[0].ToString();
                            String fileName0 = r[1].ToString();
                            String ext = r[2].ToString();
                            string ver = r[3].ToString();

                            // The WHERE clause already requires name = fileName, so only path and
                            // extension vary in this check.
                            if (ret.Where(z => z.FileName == fileName && z.Path == path && z.Extension == ext).Count() == 0)
                            {
                                DirFileElement fe = new DirFileElement(path, fileName, ext, ver);
                                ret.Add(fe);
                            }
                        }
                        tran.Commit();
                    }
                }

                return ret;
            }
            catch (Exception x)
            {
                x.ToString();
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Empties tagLookup, tags, data and tpProject, then deletes the database file so the next
        /// GetConnection call runs CreateDB on a new one. tpCostObjects has no DELETE statement
        /// here; its rows go only when the file is deleted.
        /// </summary>
        public void ClearDatabase()
        {
            SQLiteConnection con = null;
            try
            {
                con = GetConnection();
                con.Open();
                // tagLookup is emptied first because its rows reference tags and cost objects.
                SQLiteCommand cmd = new SQLiteCommand("DELETE from tagLookup", con);
                cmd.ExecuteNonQuery();
                cmd.Dispose();

                cmd = new SQLiteCommand("DELETE from tags", con);
                cmd.ExecuteNonQuery();
                cmd.Dispose();

                cmd = new SQLiteCommand("DELETE from data", con);
                cmd.ExecuteNonQuery();
                cmd.Dispose();

                cmd = new SQLiteCommand("DELETE FROM tpProject", con);
                cmd.ExecuteNonQuery();
                cmd.Dispose();

                if (con != null)
                    con.Close();

                // Setting con to null stops the finally block from closing it a second time.
                // GC.Collect with WaitForPendingFinalizers lets undisposed SQLite objects finalize
                // and let go of the file, since File.Delete fails while the file is still held
                // open.
                con = null;
                GC.Collect();
                GC.WaitForPendingFinalizers();
                DeleteDatabaseFile();

            }
            catch (Exception x)
            {
                x.ToString();
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Returns one string per (version, extension) group in the form version;extension;count.
        /// For example, three rows with version v and extension x give "v;x;3". count(name) skips
        /// rows whose name is NULL.
        /// </summary>
        public List<string> GetDBStats()
        {
            SQLiteConnection con = null;
            List<string> ret = new List<string>();
            try
            {
                con = GetConnection();
                con.Open();
                string cmdText = String.Format("SELECT version, extension, count(name) from tpProject group by version, extension");

                using (SQLiteCommand cmd = new SQLiteCommand(cmdText, con))
                {
                    using (SQLiteTransaction tran = con.BeginTransaction())
                    {
                        SQLiteDataReader r = cmd.ExecuteReader();

                        while (r.Read())
                        {
                            StringBuilder buf = new StringBuilder();
                            buf.Append(r[0]);
                            buf.Append(";");
                            buf.Append(r[1]);
                            buf.Append(";");
                            buf.Append(r[2]);
                            ret.Add(buf.ToString());
                        }
                        tran.Commit();
                    }
                }

                return ret;
            }
            catch (Exception x)
            {
                x.ToString();
                throw;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }
        }

        /// <summary>
        /// Creates the five-table schema in the file named by GetConStr; opening the connection
        /// creates an empty file when none exists. The CREATE statements have no IF NOT EXISTS, so
        /// calling this on a file that already holds the tables throws. GetConnection calls it only
        /// when the file is absent.
        /// </summary>
        public void CreateDB()
        {

            using (SQLiteConnection conn = new SQLiteConnection(GetConStr()))
            {
                conn.Open();
                
                using (var command = new SQLiteCommand(
                    "Create table tpProject (projectid INTEGER PRIMARY KEY, " +
                    "name varchar(50), " +
                    "path varchar(256), " +
                    "extension varchar(10), " +
                    "version varchar(16), " +
                    "lastMod REAL)", conn))
                {
                    command.ExecuteNonQuery();
                }

                using (var command = new SQLiteCommand("Create table tpCostObjects (coId INTEGER PRIMARY KEY, " +
                    "projectid INTEGER, " +
                    "costobjectorder INTEGER, " +
                    "Name text, " +
                    "FOREIGN KEY(projectid) REFERENCES tpproject(projectid))", conn))
                {
                    command.ExecuteNonQuery();
                }

                using (var command = new SQLiteCommand("Create table tags (tagId INTEGER PRIMARY KEY, tag TEXT)", conn))
                {
                    command.ExecuteNonQuery();
                }

                // tagLookup declares coId and tagId without a type, so SQLite stores whatever type
                // is bound; InsertDataInTrans binds long values.
                using (var command = new SQLiteCommand("Create table tagLookup (id INTEGER PRIMARY KEY, coId, tagId, " +
                    "FOREIGN KEY(coId) REFERENCES tpCostObjects(coId), " +
                    "FOREIGN KEY (tagId) REFERENCES tags(tagId))", conn))
                {
                    command.ExecuteNonQuery();
                }

                // data is an FTS4 virtual table. id holds the cost object's coId and body holds
                // the text from GetFullTextForCO, and FTSearchDB queries it with MATCH.
                using (var command = new SQLiteCommand("CREATE VIRTUAL TABLE data using fts4(id, body)", conn))
                {
                    command.ExecuteNonQuery();
                }

                conn.Close();
            }
        }

        /// <summary>
        /// Returns an unopened connection, which callers open and later close in finally. The
        /// existence check runs before every connection, so a deleted file is recreated with an
        /// empty schema.
        /// </summary>
        private SQLiteConnection GetConnection()
        {
            if (File.Exists(this.GetDBName()) == false)
                this.CreateDB();

            return new SQLiteConnection(this.GetConStr());
        }

        /// <summary>
        /// Builds one string from every element's DefinitionName, Name and Note, each followed by a
        /// space. Unlike GetFullTextForCO, it does not pass notes through CS.
        /// </summary>
        private string GetFullTextData(PbsElementList eList)
        {
            StringBuilder buf = new StringBuilder();
            foreach (var e in eList.eleList)
            {
                buf.Append(e.DefinitionName);
                buf.Append(" ");
                buf.Append(e.Name);
                buf.Append(" ");
                buf.Append(e.Note);
                buf.Append(" ");
            }
            return buf.ToString();

        }

        /// <summary>
        /// Builds the full-text body for one element as "DefinitionName Name Note " with a trailing
        /// space. A null or empty note becomes an empty string, and single quotes in a note are
        /// doubled by CS, so the note it's gives it''s.
        /// </summary>
        private string GetFullTextForCO(PbsElement eList)
        {
            StringBuilder buf = new StringBuilder();

            buf.Append(eList.DefinitionName);
            buf.Append(" ");
            buf.Append(eList.Name);
            buf.Append(" ");
            buf.Append(String.IsNullOrEmpty(eList.Note) ? "" : CS(eList.Note));
            buf.Append(" ");

            return buf.ToString();

        }

        /// <summary>
        /// Writes one batch in a single transaction, using rowId as the projectid from AddProject.
        /// For each element it inserts the cost-object row and reads its coId, then inserts the
        /// full-text row keyed by that coId. It then adds each tag as a new tags row and links
        /// every new tagId to the coId in tagLookup. If any statement throws before Commit,
        /// disposing the transaction rolls back the whole batch.
        /// </summary>
        void InsertDataInTrans(SQLiteConnection con, List<PbsElement> pbsList, long rowId)
        {
            using (SQLiteTransaction tran = con.BeginTransaction())
            {
                foreach (PbsElement ele in pbsList)
                {
                    using (SQLiteCommand cmd = new SQLiteCommand("INSERT INTO tpCostObjects (projectId, Name, costobjectorder) VALUES (@ProjectId, @Name, @CostObjectOrder)", con))
                    {
                        cmd.Parameters.AddWithValue("@ProjectId", rowId);
                        cmd.Parameters.AddWithValue("@Name", ele.Name);
                        cmd.Parameters.AddWithValue("@CostObjectOrder", ele.Order);
                        cmd.ExecuteNonQuery();
                    }

                    long coId = 0;
                    // Read on the same connection straight after the insert, before any other
                    // INSERT changes last_insert_rowid.
                    SQLiteDataReader r = new SQLiteCommand("SELECT last_insert_rowId()", con).ExecuteReader();
                    while (r.Read())
                    {
                        coId = (Int64)r[0];
                    }

                    string data = this.GetFullTextForCO(ele);
                    using (SQLiteCommand cmd = new SQLiteCommand("INSERT INTO data(Id, body) VALUES (@Id, @Body)", con))
                    {
                        cmd.Parameters.AddWithValue("@Id", coId);
                        cmd.Parameters.AddWithValue("@Body", data);
                        cmd.ExecuteNonQuery();
                    }

                    List<long> tagIds = new List<long>();

                    // Tags are not looked up before insert, so the same tag text on two elements
                    // gets two separate tags rows and ids.
                    foreach (string tag in ele.tags)
                    {
                        using (SQLiteCommand cmd = new SQLiteCommand("INSERT INTO tags(tag) VALUES (@Tag)", con))
                        {
                            cmd.Parameters.AddWithValue("@Tag", tag);
                            cmd.ExecuteNonQuery();
                        }

                        long tagId = 0;
                        r = new SQLiteCommand("SELECT last_insert_rowId()", con).ExecuteReader();
                        while (r.Read())
                        {
                            tagId = (Int64)r[0];
                        }
                        tagIds.Add(tagId);

                    }

                    // Links are written once all tags for the element exist, one tagLookup row per
                    // tag id collected above.
                    foreach (long id in tagIds)
                    {
                        using (SQLiteCommand cmd = new SQLiteCommand("INSERT INTO tagLookup (coId, tagId) VALUES (@CoId, @TagId)", con))
                        {
                            cmd.Parameters.AddWithValue("@CoId", coId);
                            cmd.Parameters.AddWithValue("@TagId", id);
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                tran.Commit();
            }
        }

        /// <summary>
        /// Path.Combine returns its second argument unchanged when that argument is rooted. So when
        /// GetDBDirectory yields an absolute directory, the file deleted is the same one
        /// GetConnection opens.
        /// </summary>
        private void DeleteDatabaseFile()
        {
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, GetDBName()));
        }

        /// <summary>
        /// Doubles each single quote; used only on note text placed in the full-text body.
        /// </summary>
        private string CS(string inStr)
        {
            return inStr.Replace("'", "''");
        }

        /// <summary>
        /// Finds the database folder from the AppDataPath value of a fixed key in the current
        /// user's registry hive, adds two subfolders, and creates the folder if needed. It throws
        /// when the key is missing. It runs on every GetDBName call, so every connection request
        /// reads the registry.
        /// </summary>
        String GetDBDirectory()
        {
            RegistryKey installedAppKey = Registry.CurrentUser.OpenSubKey("Software\\TorsaNo\\TruePlanning_16_4");
            if (installedAppKey == null)
                throw new Exception("TruePlanning does not appear to be installed properly: registry entry to locate database not found.");
            string userPath = installedAppKey.GetValue("AppDataPath").ToString();
            userPath = Path.Combine(userPath, "TruePlanning_16_4", "TE");
            if (Directory.Exists(userPath) == false)
                Directory.CreateDirectory(userPath);

            return userPath;
        }

        /// <summary>
        /// The database file is named TEBucket, with no extension, inside that folder.
        /// </summary>
        private string GetDBName()
        {
            return Path.Combine(GetDBDirectory(), "TEBucket");
        }

        /// <summary>
        /// Version=3 selects the SQLite 3 file format in the System.Data.SQLite connection string.
        /// </summary>
        private string GetConStr()
        {
            string dbName = GetDBName();
            string dbStr = "Data Source=" + dbName + ";Version=3";

            return dbStr;
        }



    }
}
