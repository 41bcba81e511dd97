/*
 * Creates a SQLite database file named TPBucket with a project table and a tags table that
 * references it, fills it with sample rows, then reads every project with its tags and writes them
 * to a text report. PlayWithDB drives the whole flow: only when the file is absent does it call
 * CreateDB and then FillDBOrig, and after that it reads the data back. All methods open their own
 * connections from the shared ConStr.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using TrueViewerDomain;

namespace TrueViewerLib
{
    public class DBUtility
    {
        private const string ConStr = "Data Source=TPBucket;Version=3;";

        /// <summary>
        /// Unix epoch in UTC; FillDBOrig subtracts it from the current time so lastMod holds whole
        /// seconds since 1970.
        /// </summary>
        private DateTime unixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        public void CreateDB()
        {
            using(var con = new SQLiteConnection(ConStr))
            {
                con.Open();
                // The tables are created without IF NOT EXISTS, so this throws if they already
                // exist; PlayWithDB only calls it when the TPBucket file is missing.
                var cmd = new SQLiteCommand("Create table tpProject (projectid INTEGER PRIMARY KEY, name varchar(50), path varchar(256), lastMod REAL)", con);
                cmd.ExecuteNonQuery();
                var cmd2 = new SQLiteCommand("Create table tags (id INTEGER PRIMARY KEY, projectid INTEGER, value varchar(250), FOREIGN KEY(projectid) REFERENCES tpproject(projectid))", con);
                cmd2.ExecuteNonQuery();

                con.Close();
            }

        }

        private void FillDBOrig()
        {
            using (var con = new SQLiteConnection(ConStr))
            {
                con.Open();
                long newKey = 0;

                for (int outer = 0; outer < 100; outer++)
                {
                    // The cast truncates the fraction, so a moment 1.9 seconds past a whole second
                    // is stored as that whole second.
                    long currTime = (long)(DateTime.Now - unixEpoch).TotalSeconds;
                    using (var cmd = new SQLiteCommand(String.Format("INSERT INTO tpproject (name, path, lastMod) values('{0}','{1}', {2})", outer.ToString(), outer.ToString(), currTime), con))
                    {
                        // Each project row and its 100 tag rows are committed together in one
                        // transaction.
                        using (var transaction = con.BeginTransaction())
                        {
                            cmd.ExecuteNonQuery();
                            // last_insert_rowid returns the projectid just assigned by the INTEGER
                            // PRIMARY KEY, which the tag rows below use as their foreign key.
                            var reader = new SQLiteCommand("select last_insert_rowId()", con).ExecuteReader();
                            while (reader.Read())
                            {
                                newKey = (long)reader[0];
                            }                          

                            // With both loops at 100 this yields 100 projects and 10,000 tag rows.
                            for (int inner = 0; inner < 100; inner++)
                            {
                                var cmd2 = new SQLiteCommand(String.Format("INSERT INTO tags (projectid, value) VALUES({0}, '{1}')", newKey, inner.ToString()), con);
                                cmd2.ExecuteNonQuery();
                            }
                            transaction.Commit();
                        }
                    }
                }

                con.Close();
            }
        }

        public void PlayWithDB()
        {
            // The relative Data Source means this checks the same working-directory file that
            // SQLite opens.
            if (!File.Exists("TPBucket"))
            {
                CreateDB();
                FillDBOrig();
            }

            using (var con = new SQLiteConnection(ConStr))
            {
                con.Open();
                var cmd = new SQLiteCommand("Select projectid, name, path, lastMod from tpproject order by projectid desc", con);
                var reader = cmd.ExecuteReader();

                // All projects are buffered first so the tag queries below can run on the same
                // connection afterwards.
                List<TPProject> projectPurge = new List<TPProject>();

                while (reader.Read())
                {
                    projectPurge.Add(new TPProject()
                    {
                        Id = (long)reader[0],
                        Name = reader[1].ToString(),
                        Path = reader[2].ToString(),
                        LastMod = reader[3].ToString()
                    });
                }

                // One query per project loads its tags into item.tags, in the descending-id order
                // read above.
                foreach (var item in projectPurge)
                {
                    var reader2 = new SQLiteCommand(String.Format("select value from tags where projectid = {0}", item.Id), con).ExecuteReader();
                    while (reader2.Read())
                    {
                        item.tags.Add(reader2[0].ToString());
                    }
                }

                // Passing false overwrites any existing report instead of appending.
                StreamWriter sw = new StreamWriter(@"c:\a\sqliteTest.txt", false);
                foreach (var item in projectPurge)
                {
                    sw.WriteLine(String.Format("Id: {0} - Name: {1} - Path: {2} - latMod: {3}", item.Id, item.Name, item.Path, item.LastMod));
                    foreach (var sitem in item.tags)
                    {
                        sw.WriteLine(sitem);
                    }
                    sw.WriteLine("**********************\n\n");
                }
                sw.Close();

                con.Close();
            }

            Console.WriteLine("Complete");
            // Blocks until Enter is pressed before returning.
            Console.ReadLine();
        }
    }
}
