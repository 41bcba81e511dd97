/*
 * Abstract engine subclass that only holds a private connection string, set to empty at
 * construction.
 */
using System;
using ValvoVex.Engine.Base;

namespace ValvoVex.Engine.MongoDB
{
    public abstract class MongoDBEngine : DBEngineBase
    {
        private string _connectionString;

        public MongoDBEngine() : base()
        {
            _connectionString = String.Empty;
        }
    }
}
