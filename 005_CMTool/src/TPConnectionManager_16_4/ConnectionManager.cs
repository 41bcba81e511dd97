using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.Win32;

namespace TPConnectionManager_16_4
{
    /// <summary>
    /// The saved database connections of the cost tool, kept in the registry: one subkey per
    /// connection under Software\PRICE Systems\TruePlanning_16_4\Connections, holding its
    /// ConnectionName and settings, and the default connection's name in the value Default.
    /// </summary>
    public class ConnectionManager
    {
        public Connections Connections { get; } = new Connections();
    }

    public class Connections : IEnumerable
    {
        internal const string RegistryPath = @"Software\PRICE Systems\TruePlanning_16_4\Connections";
        private const string DefaultValue = "Default";

        private static RegistryKey Open(bool localMachine)
        {
            return (localMachine ? Registry.LocalMachine : Registry.CurrentUser).CreateSubKey(RegistryPath);
        }

        public void New(string name, string provider, string dataBase, string dataServer, bool trustedConnection,
                        string userName, string password, bool localMachine, bool persistPassword)
        {
            if (Exists(name, localMachine))
                throw new Exception(string.Format("Connection '{0}' already exists.", name));
            using (RegistryKey root = Open(localMachine))
            using (RegistryKey key = root.CreateSubKey(name))
            {
                key.SetValue("ConnectionName", name);
                key.SetValue("Provider", provider);
                key.SetValue("DataBase", dataBase);
                key.SetValue("DataServer", dataServer);
                key.SetValue("TrustedConnection", trustedConnection ? 1 : 0);
                key.SetValue("UserName", userName ?? "");
                key.SetValue("PersistPassword", persistPassword ? 1 : 0);
                if (persistPassword)
                    key.SetValue("Password", password ?? "");
            }
        }

        public void Delete(string name, bool localMachine)
        {
            if (!Exists(name, localMachine))
                throw new Exception(string.Format("Connection '{0}' does not exist.", name));
            using (RegistryKey root = Open(localMachine))
                root.DeleteSubKeyTree(name);
        }

        public bool Exists(string name, bool localMachine)
        {
            if (string.IsNullOrEmpty(name))
                return false;
            using (RegistryKey root = Open(localMachine))
            using (RegistryKey key = root.OpenSubKey(name))
                return key != null;
        }

        public Connection ItemByName(string name)
        {
            if (!Exists(name, false))
                throw new Exception(string.Format("Connection '{0}' does not exist.", name));
            using (RegistryKey root = Open(false))
            using (RegistryKey key = root.OpenSubKey(name))
                return new Connection(key);
        }

        public string GetDefaultName()
        {
            using (RegistryKey root = Open(false))
                return (string)root.GetValue(DefaultValue, "");
        }

        public void SetDefaultName(string name, bool localMachine)
        {
            if (!Exists(name, localMachine))
                throw new Exception(string.Format("Connection '{0}' does not exist.", name));
            using (RegistryKey root = Open(localMachine))
                root.SetValue(DefaultValue, name);
        }

        public void DeleteAllConnections(bool localMachine)
        {
            (localMachine ? Registry.LocalMachine : Registry.CurrentUser).DeleteSubKeyTree(RegistryPath, false);
        }

        public IEnumerator GetEnumerator()
        {
            List<Connection> connections = new List<Connection>();
            using (RegistryKey root = Open(false))
                foreach (string name in root.GetSubKeyNames())
                    using (RegistryKey key = root.OpenSubKey(name))
                        connections.Add(new Connection(key));
            return connections.GetEnumerator();
        }
    }

    public class Connection
    {
        private readonly string m_provider;
        private readonly bool m_trustedConnection;
        private readonly string m_userName;
        private readonly string m_password;

        internal Connection(RegistryKey key)
        {
            Name = (string)key.GetValue("ConnectionName");
            DataBase = (string)key.GetValue("DataBase");
            DataServer = (string)key.GetValue("DataServer");
            m_provider = (string)key.GetValue("Provider");
            m_trustedConnection = (int)key.GetValue("TrustedConnection", 0) != 0;
            m_userName = (string)key.GetValue("UserName", "");
            m_password = (string)key.GetValue("Password");
        }

        public string Name { get; }
        public string DataBase { get; }
        public string DataServer { get; }

        /// <summary>The OLE DB connection string; the password is in it only when it was persisted.</summary>
        public string _GetConnectionString()
        {
            string security = m_trustedConnection
                ? "Integrated Security=SSPI;Persist Security Info=False"
                : "User ID=" + m_userName + (m_password != null ? ";Password=" + m_password + ";Persist Security Info=True" : ";Persist Security Info=False");
            return "Provider=" + m_provider + ";" + security + ";Initial Catalog=" + DataBase + ";Data Source=" + DataServer;
        }
    }
}
