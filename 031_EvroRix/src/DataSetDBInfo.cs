using System;

namespace EvroRix
{

    /// <summary>
    /// Our class represents one DataSet in the database.  We have a one to to one corresp, between athis class and the database "dataset" table.
    /// </summary>
    public class DataSetDBInfo
    {
        private string _connectionString;  // the conn. string from the db-table
        public Guid DataSetId { get; set; } // a unique guid = the pk in the table
        // The Name and Description should be identical to the datasource name + description as defined in the TPDataSources.dat file.
        public string Name { get; set; } // dataset name
        public string Description { get; set; }    // dataset description
        public string Tags { get; set; } // tags - if I have any ever....
        public string DatabaseType { get; set; }   // database engine type
        public string ConnectionString
        {
            get { return _connectionString; }
            // Every assignment reparses, so FullPath depends on the DatabaseType in force at that
            // moment. Set DatabaseType before ConnectionString.
            set { _connectionString = value; ParseConnectionString(); }
        }

        public DateTime TimeStamp { get; set; } // timestamp
        public string Version { get; set; }  // df version
        public string FilterConditions { get; set; } // the filter conditions live here when the db is created. To be retired as a wsasted effort, redundant w/ the filters table.
        public string FullPath { get; private set; } // the full path to the db file we are using - be it .db or .sdf
        public string Calibrations { get; set; } // a comma separated string of calibraions
        public DataSetDBInfo()
        {
            Clear();
        }
        public void Clear()
        {
            DataSetId = Guid.Empty;
            Name = string.Empty;
            Description = string.Empty;
            Tags = string.Empty;
            // This must come before the ConnectionString reset below, because that assignment
            // reparses against the current DatabaseType.
            DatabaseType = ValvoVex.Model.Globals.DATABASE_TYPE_SQLITE;
            ConnectionString = string.Empty;
            TimeStamp = DateTime.MinValue;
            Version = string.Empty;
            FilterConditions = string.Empty;
            FullPath = string.Empty;
            Calibrations = string.Empty;
        }
        private void ParseConnectionString()
        {
            // The db engine will later complain if the conn string is bad.  Let it do it's job.
            if (string.IsNullOrWhiteSpace(_connectionString))
            {
                FullPath = string.Empty;
                return;
            }

            // Only process for SQLite databases
            if (DatabaseType != ValvoVex.Model.Globals.DATABASE_TYPE_SQLITE)
            {
                // FullPath is left as it was, so a path derived earlier under SQLite survives a
                // later change of engine.
                return;
            }

            // Database source=C:\\tfdata\\testexport.db;
            int ixEquals = _connectionString.IndexOf("=");
            // If there is no '=' or nothing follows it, FullPath keeps its previous value.
            if (ixEquals >= 0 && _connectionString.Length > ixEquals + 1)
            {
                // Everything after the first '=' up to the next ';' is taken and trimmed, so "Data
                // Source=C:\tfdata\a.db;" gives "C:\tfdata\a.db".
                string value = _connectionString.Substring(ixEquals + 1);
                int ixSemi = value.IndexOf(';');
                if (ixSemi >= 0)
                    value = value.Substring(0, ixSemi);
                FullPath = value.Trim();
            }
        }
    }

}
