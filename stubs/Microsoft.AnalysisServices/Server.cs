// Stand-in for the Analysis Management Objects: written from the calls the program makes, not the
// maker's library. It lists the databases (DBSCHEMA_CATALOGS) and cubes (MDSCHEMA_CUBES) of the
// server it connects to through the real ADOMD.NET client, and reads a cube's language as the
// LocaleIdentifier property the server reports for that database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace Microsoft.AnalysisServices
{
    public class Server
    {
        private string _connectionString;
        private List<Database> _databases;

        /// <summary>Takes a connection string, or a server name that becomes its Data Source.</summary>
        public void Connect(string connectionString)
        {
            _connectionString = connectionString.ToUpperInvariant().Contains("DATA SOURCE=") ? connectionString : "Data Source=" + connectionString;
            _databases = new List<Database>();
            using (var conn = new AdomdConnection(_connectionString))
            {
                conn.Open();
                foreach (DataRow row in conn.GetSchemaDataSet(AdomdSchemaGuid.Catalogs, null).Tables[0].Rows)
                    _databases.Add(new Database(this, Convert.ToString(row["CATALOG_NAME"])));
            }
        }

        public IEnumerable<Database> Databases
        {
            get { if (_databases == null) throw new InvalidOperationException("Not connected."); return _databases; }
        }

        internal AdomdConnection Open(string catalog)
        {
            var b = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = _connectionString };
            b.Remove("Initial Catalog");
            b["Catalog"] = catalog;
            var conn = new AdomdConnection(b.ConnectionString);
            conn.Open();
            return conn;
        }
    }

    public class Database
    {
        private readonly Server _server;
        private List<Cube> _cubes;
        internal Database(Server server, string name) { _server = server; Name = name; }

        public string Name { get; private set; }

        public IEnumerable<Cube> Cubes
        {
            get
            {
                if (_cubes != null) return _cubes;
                _cubes = new List<Cube>();
                using (AdomdConnection conn = _server.Open(Name))
                {
                    int language = 0;
                    DataTable props = conn.GetSchemaDataSet(AdomdSchemaGuid.XmlaProperties, new object[] { "LocaleIdentifier" }).Tables[0];
                    if (props.Rows.Count > 0) int.TryParse(Convert.ToString(props.Rows[0]["Value"]), out language);
                    foreach (CubeDef c in conn.Cubes)
                        if (c.Type == CubeType.Cube) _cubes.Add(new Cube(c.Name, language));
                }
                return _cubes;
            }
        }
    }

    public class Cube
    {
        internal Cube(string name, int language) { Name = name; Language = language; }
        public string Name { get; private set; }
        public int Language { get; private set; }
    }
}
