/*
 * Implements a command-line tool that takes a verb in args[0] and runs the matching connection or
 * registry operation. For each verb, Main calls ProcessArguments to build a dictionary of defaults
 * overlaid with the parsed switches. If that call reports success, the matching instance method
 * runs inside a try block that prints the exception message instead of letting it escape. The
 * connection methods strip everything from the first '\0' onward, validate their inputs and create
 * a fresh ConnectionManager per call, while the registry methods act only under CurrentUser. The
 * static log can redirect Console output to a file during parsing, and each verb's finally block
 * closes it.
 */
namespace CMTool 
{
    using System;
    using System.Collections.Generic;
    using TPConnectionManager_16_4;
    using System.IO;
    using CommandLineParser;
    using Microsoft.Win32;

    public partial class CMTool
    {
        /// <summary>
        /// Entry point. The help text is only reached with no arguments or a bare "?", and every
        /// other first argument is treated as a verb whose switches follow it.
        /// </summary>
        public static void Main(string[] args)
        {
            // Main is static but the operations are instance methods, so one instance serves the
            // single verb this run executes.
            CMTool cm = new CMTool();
            // Filled by ProcessArguments, which adds its default keys with Add, so this dictionary
            // must start empty and be parsed only once per run.
            Dictionary<string, string> argProps = new Dictionary<string, string>();
            if(args.Length == 0 || args[0] == "?")
            {
                Console.WriteLine("CMTool <CreateConnection | DeleteConnection | ListConnections | GetDefaultName |SetDefaultName| Exists | CopyRegistryKey | DeleteRegistryKey> -C[.]");
                Console.WriteLine("       -S[.] -U[.] -P[.] -E -d[.] -o[.] -p -m -r[.] -s[.] -R[.] -D[.]");
                Console.WriteLine("   -V = Provider name (SQLOLEDB.1)");
                Console.WriteLine("   -C = Connection name");
                Console.WriteLine("   -S = SQL Server Instance name");
                Console.WriteLine("   -U = Database User (For SQL Connections only)");
                Console.WriteLine("   -P = Database Password (For SQL Connections only)");
                Console.WriteLine("   -E = trusted connection");
                Console.WriteLine("   -d = Database name");
                Console.WriteLine("   -o = Logging path");
                Console.WriteLine("   -p = persist password");
                Console.WriteLine("   -r = source root registry name(CurrentUser)");
                Console.WriteLine("   -s = source registry key path");
                Console.WriteLine("   -R = destination root registry name(CurrentUser)");
                Console.WriteLine("   -D = desitnation registry path");
                return;
            }
        	// The verb is matched with exact, case-sensitive string comparison, so
        	// "createconnection" falls through to "Unknown Command".
        	switch(args[0])
            {
                case("CreateConnection"):
                    {
                        // Parsing sits outside the try block, so exceptions thrown while parsing
                        // are not caught here. If -o is present, Console output is already
                        // redirected to the log file before any message below is written.
                        bool paramsOK = ProcessArguments(args, "C:V:S:d:U:P:d:o:pE", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                // TrustedConnection defaults to "no" and becomes "true" only when
                                // -E is given, so a missing -E means SQL login with -U and -P. The
                                // localMachine argument is fixed to false, as in every connection
                                // verb.
                                cm.CreateConnection(argProps["ConnectionName"], argProps["Provider"],
                                                    argProps["DbName"], argProps["InstanceName"],
					                                (argProps["TrustedConnection"].Equals("true")), argProps["UserName"],
                                                    argProps["Password"], false, argProps["PersistPassword"].Equals("true"));
                                Console.WriteLine("Connection Created");
                            }
                        }
                        catch (System.Exception ce)
                        {
                            // Only one level of wrapping is unwrapped: if an inner exception
                            // exists, only its message is printed and the outer message is
                            // dropped.
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            // Flushes and closes the log file when -o redirected output. Without
                            // -o the writer is null and this does nothing.
                            log.Close();
                        }
                    } break;
                case("DeleteConnection"):
                    {
                        // Accepts the same switches as CreateConnection except -V, but only the
                        // connection name is used.
                        bool paramsOK = ProcessArguments(args, "C:S:d:U:P:d:o:pE", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                cm.DeleteConnection(argProps["ConnectionName"], false);
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }

                    } break;
                case("ListConnections"):
                    {
                        // Only -o is accepted for listing, since ListConnections takes no filter.
                        bool paramsOK = ProcessArguments(args, "o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                // A new dictionary is needed because ListConnections adds each
                                // name with Add and would throw on a name already present.
                                Dictionary<string, string> connections = new Dictionary<string, string>();
                                cm.ListConnections(connections);
                                foreach(KeyValuePair<string, string> connection in connections)
                                {
                                    Console.WriteLine("Connection Name:{0}", connection.Key);
                                    Console.WriteLine("Connection String:{0}", connection.Value);
                                }
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }
                    } break;
                case("GetDefaultName"):
                    {
                        bool paramsOK = ProcessArguments(args, "o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                // Prints the default connection name as returned.
                                Console.WriteLine(cm.GetDefaultName());
                                // Waits for a line of input, or end of input, before the finally
                                // block closes the log, so the name stays on screen when run
                                // interactively.
                                Console.ReadLine();
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }
                    } break;
                case("SetDefaultName"):
                    {
                        bool paramsOK = ProcessArguments(args, "C:o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                // The -C value, or "local" when omitted, becomes the default. The
                                // method validates it after trimming at any '\0'.
                                cm.SetDefaultName(argProps["ConnectionName"], false );
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }
                    } break;
                case("Exists"):
                    {
                        bool paramsOK = ProcessArguments(args, "C:o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                // Exists returns a bool, so this verb reports its result only
                                // through the printed message.
                                if (cm.Exists(argProps["ConnectionName"], false) == true)
                                {
                                    Console.WriteLine("Connection Exists");
                                }
                                else
                                {
                                    Console.WriteLine("Connection does not Exists");
                                }
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }


                    } break;
                case("DeleteAllConnections"):
                    {
                        // -C is accepted and parsed, but the call below takes no name and only the
                        // fixed localMachine flag.
                        bool paramsOK = ProcessArguments(args, "C:o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                cm.DeleteAllConnections(false);
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }

                    } break;
                case ("CopyRegistryKey"):
                    {
                        // All four registry properties default to "", so omitting -r, -s, -R or -D
                        // makes CopyRegistryKey throw its "null or blank" exception.
                        bool paramsOK = ProcessArguments(args, "r:s:R:D:o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                cm.CopyRegistryKey(argProps["SrcRootRegistryName"], argProps["SrcRegistryKeyPath"],
                                    argProps["DestRootRegistryName"], argProps["DestRegistryKeyPath"]);
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }
                    } break;
                case ("DeleteRegistryKey"):
                    {
                        // Only the source root (-r) and path (-s) are needed, since this verb
                        // deletes without copying.
                        bool paramsOK = ProcessArguments(args, "r:s:o:", argProps);
                        try
                        {
                            if(true == paramsOK)
                            {
                                cm.DeleteRegistryKey(argProps["SrcRootRegistryName"], argProps["SrcRegistryKeyPath"]);
                            }
                        }
                        catch (System.Exception ce)
                        {
                            if( null == ce.InnerException)
                            {
                                Console.WriteLine(ce.Message);
                            }
                            else
                            {
                                Console.WriteLine(ce.InnerException.Message);
                            }
                        }
                        finally
                        {
                            log.Close();
                        }
                    } break;
                default:
                    {
                        // An empty line is printed first, so the message is separated from any
                        // earlier output.
                        Console.WriteLine("");
                        Console.WriteLine("Unknown Command");
                    } break;
            }
        }

        /// <summary>
        /// Creates a named connection through ConnectionManager. Each string is first cut at its
        /// first '\0', for example "Prod\0junk" becomes "Prod", and then name, database and
        /// instance must be non-blank.
        /// </summary>
        public void CreateConnection(string connectionName, string providerName, string dbName,
                                     string instanceName, bool trustedConnection, string userName,
                                     string password, bool localMachine, bool persistPassword)
        {
            connectionName = RemoveEndNull(connectionName);
            providerName = RemoveEndNull(providerName);
            dbName = RemoveEndNull(dbName);
            instanceName = RemoveEndNull(instanceName);
            userName = RemoveEndNull(userName);
            password = RemoveEndNull(password);
            ValidateConnectionName(connectionName);
            ValidateDBName(dbName);
            ValidateInstanceName(instanceName);
            // User and password are only validated when trustedConnection is false, so a trusted
            // connection may carry empty credentials.
            if( false == trustedConnection)
            {//for trusted connections, user and password are not required
                ValidateUserName(userName);
                ValidatePassword(password);
            }
            // providerName is passed on without validation, so an empty -V value reaches
            // Connections.New as "".
            ConnectionManager connectionMgr = new ConnectionManager();
            connectionMgr.Connections.New(connectionName, providerName , dbName, instanceName,
                                          trustedConnection, userName, password, localMachine, persistPassword);
        }
        /// <summary>
        /// Fills the caller's dictionary with connection name mapped to connection string. Add
        /// throws ArgumentException if two connections share a name or the dictionary already holds
        /// one.
        /// </summary>
        public void ListConnections(Dictionary<string,string> ConnectionString)
        {
            ConnectionManager connectionMgr = new ConnectionManager();
            foreach(Connection connection in connectionMgr.Connections)
            {
                ConnectionString.Add(connection.Name, connection._GetConnectionString());
            }
        }
        /// <summary>
        /// The name is trimmed at '\0' and must be non-blank before the delete is requested.
        /// </summary>
        public void DeleteConnection( string connectionName, bool localMachine)
        {
            connectionName = RemoveEndNull(connectionName);
            ValidateConnectionName(connectionName);
            ConnectionManager connectionMgr = new ConnectionManager();
            connectionMgr.Connections.Delete(connectionName, localMachine);
        }
        /// <summary>
        /// Needs no arguments and returns whatever Connections.GetDefaultName gives, unchanged.
        /// </summary>
        public string GetDefaultName()
        {
            ConnectionManager connectionMgr = new ConnectionManager();
            return connectionMgr.Connections.GetDefaultName();
        }
        /// <summary>
        /// Same trimming and validation as DeleteConnection, then the name is stored as the
        /// default.
        /// </summary>
        public void SetDefaultName(string defConn, bool localMachine)
        {
            defConn = RemoveEndNull(defConn);
            ValidateConnectionName(defConn);
            ConnectionManager connectionMgr = new ConnectionManager();
            connectionMgr.Connections.SetDefaultName(defConn, localMachine);
        }
         /// <summary>
         /// Looks up a connection by name and writes its database and server back through the ref
         /// parameters, replacing whatever the caller passed in.
         /// </summary>
         public void GetDBInfo(string connectionName, ref string dbName, ref string instanceName)
        {
            connectionName = RemoveEndNull(connectionName);
            dbName = RemoveEndNull(dbName);
            instanceName = RemoveEndNull(instanceName);
            ConnectionManager connectionMgr = new ConnectionManager();
            Connection conn = connectionMgr.Connections.ItemByName(connectionName);
            dbName = conn.DataBase;
            instanceName = conn.DataServer;
        }
        /// <summary>
        /// Only the name is trimmed; it is not validated, so a blank name goes straight to
        /// Connections.Exists.
        /// </summary>
        public bool Exists(string connectionName, bool localMachine)
        {
            connectionName = RemoveEndNull(connectionName);
            ConnectionManager connectionMgr = new ConnectionManager();
            return connectionMgr.Connections.Exists(connectionName, localMachine);
        }
        public void DeleteAllConnections( bool localMachine)
        {
            ConnectionManager conMgr = new ConnectionManager();
            conMgr.Connections.DeleteAllConnections(localMachine);
        }
        /// <summary>
        /// Deletes a key and its whole subtree under CurrentUser. Both arguments must be non-blank,
        /// and "LocalMachine" throws.
        /// </summary>
        public void DeleteRegistryKey(string srcRootRistryName, string srcRegistryKeyPath)
        {
            if (!IsValidString(srcRootRistryName))
                throw new Exception("Source Root Registry Name is null or blank.");
            if (!IsValidString(srcRegistryKeyPath))
                throw new Exception("Source Registry Key Path is null or blank.");
            if (srcRootRistryName == "LocalMachine")
                throw new Exception("LocalMachine no longer supported.");
            RegistryKey srcRootRKey = null;
            // Any root name other than "CurrentUser" or "LocalMachine" makes the method return
            // without doing anything or reporting it.
            if (srcRootRistryName == "CurrentUser")
            {
                srcRootRKey = Registry.CurrentUser;
            }
            else return;

            // Only one leading backslash is removed: "\Software\App" becomes "Software\App",
            // because Registry paths are relative to the root key.
            if (srcRegistryKeyPath.IndexOf("\\") == 0)
                srcRegistryKeyPath = srcRegistryKeyPath.Remove(0, 1);
            // DeleteSubKeyTree removes the key with all its subkeys and values, and throws
            // ArgumentException if the key does not exist.
            srcRootRKey.DeleteSubKeyTree(srcRegistryKeyPath);
        }
        /// <summary>
        /// Copies a key tree from one CurrentUser path to another. All four arguments must be
        /// non-blank, neither root may be "LocalMachine", and any other root name except
        /// "CurrentUser" makes it return silently.
        /// </summary>
        public void CopyRegistryKey(string srcRootRistryName, string srcRegistryKeyPath,
            string destRootRistryName, string destRegistryKeyPath)
        {
                    
            if (!IsValidString(srcRootRistryName))
                throw new Exception("Source Root Registry Name is null or blank.");
            if (!IsValidString(srcRegistryKeyPath))
                throw new Exception("Source Registry Key Path is null or blank.");
            if (!IsValidString(destRootRistryName))
                throw new Exception("Source Root Registry Name is null or blank.");
            if (!IsValidString(destRegistryKeyPath))
                throw new Exception("Destination Registry Key Path is null or blank.");

            if (srcRootRistryName == "LocalMachine")
                throw new Exception("LocalMachine no longer supported.");
            if (destRootRistryName == "LocalMachine")
                throw new Exception("LocalMachine no longer supported.");

            RegistryKey srcRootRKey = null;
            RegistryKey destRootRKey = null;
            if (srcRootRistryName == "CurrentUser")
            {
                srcRootRKey = Registry.CurrentUser;
            }
            else return;
            if (destRootRistryName == "CurrentUser")
            {
                destRootRKey = Registry.CurrentUser;
            }
            else return;
            // As in DeleteRegistryKey, a single leading backslash is stripped from each path, for
            // example "\Src" becomes "Src".
            if (srcRegistryKeyPath.IndexOf("\\") == 0)
                srcRegistryKeyPath = srcRegistryKeyPath.Remove(0, 1);
            if ( destRegistryKeyPath.IndexOf("\\") == 0)
                destRegistryKeyPath = destRegistryKeyPath.Remove(0, 1);
            // OpenSubKey returns null when the source key is missing. CreateSubKey opens or
            // creates the destination, so the destination exists afterward even when there was
            // nothing to copy.
            RegistryKey srcRKey = srcRootRKey.OpenSubKey(srcRegistryKeyPath, false);
            RegistryKey destRKey = destRootRKey.CreateSubKey(destRegistryKeyPath);
            // Values already in the destination are overwritten only when a source value has the
            // same name; other existing values and subkeys are left in place.
            CopySubRegistryKey(srcRKey, destRKey);
        }
        /// <summary>
        /// Copies all values of srcKey into destKey, then recurses depth-first into each subkey. A
        /// null srcKey ends the recursion without writing anything.
        /// </summary>
        private void CopySubRegistryKey(RegistryKey srcKey, RegistryKey destKey)
        {
            if (null == srcKey)
                return ;
            string[] srcKeyValues = srcKey.GetValueNames();
            for (int i = 0; i < srcKeyValues.Length; i++)
            {
                // SetValue is called without a value kind, so the registry type is chosen from the
                // .NET type of the data returned by GetValue.
                destKey.SetValue(srcKeyValues[i], srcKey.GetValue(srcKeyValues[i]));
            }
            //recursively copy the key values in the sub keys
            string[] srcSubKeysNames = srcKey.GetSubKeyNames();
            for (int i = 0; i < srcSubKeysNames.Length; i++)
            {
                // Each child is opened read-only and its counterpart is created or opened under
                // destKey, so the destination mirrors the source hierarchy level by level.
                RegistryKey subKey = srcKey.OpenSubKey(srcSubKeysNames[i], false);
                CopySubRegistryKey(subKey, destKey.CreateSubKey(srcSubKeysNames[i]));
            }
        }
        /// <summary>
        /// Builds the property dictionary for one verb: defaults first, then one entry per parsed
        /// switch, then a validity check against the verb's accepted-switch string. The returned
        /// bool decides whether Main runs the operation.
        /// </summary>
        public static bool ProcessArguments(string[] args, string acceptedArgList, Dictionary<string, string> argProperties)
        {
            // Add throws ArgumentException on an existing key, so argProperties must be empty on
            // entry.
            argProperties.Add("ConnectionName", "local");
            argProperties.Add("InstanceName", "local");
            argProperties.Add("UserName", "");
            argProperties.Add("Password", "");
            argProperties.Add("TrustedConnection", "no");
            argProperties.Add("DbName", "TruePlanning");
            argProperties.Add("LogOutputFile", "");
            argProperties.Add("PersistPassword", "false");
            argProperties.Add("SrcRootRegistryName", "");
            argProperties.Add("SrcRegistryKeyPath", "");
            argProperties.Add("DestRootRegistryName", "");
            argProperties.Add("DestRegistryKeyPath", "");
            argProperties.Add("Provider", "SQLOLEDB.1");

            // Maps each switch letter to its property name and is handed to IsValidParameters
            // together with acceptedArgList.
            Dictionary<string, string> acceptedArgs = new Dictionary<string, string>();
            acceptedArgs.Add("C", "ConnectionName");
            acceptedArgs.Add("S", "InstanceName");
            acceptedArgs.Add("U", "UserName");
            acceptedArgs.Add("P", "Password");
            acceptedArgs.Add("E", "TrustedConnection");
            acceptedArgs.Add("d", "DbName");
            acceptedArgs.Add("o", "LogOutputFile");
            acceptedArgs.Add("p", "PersistPassword");
            acceptedArgs.Add("r", "SrcRootRegistryName");
            acceptedArgs.Add("s", "SrcRegistryKeyPath");
            acceptedArgs.Add("R", "DestRootRegistryName");
            acceptedArgs.Add("D", "DestRegistryKeyPath");
            acceptedArgs.Add("V", "Provider");

            Arguments arguments = new Arguments(args);
            foreach (KeyValuePair<string,string> pair in arguments.Parameters)
            {
                // Each parameter key must be exactly one character: Convert.ToChar(string) throws
                // FormatException otherwise. Letters not listed below are skipped by this switch.
                switch (Convert.ToChar(pair.Key))
                {
                    case ('C'):
                        {
                            argProperties["ConnectionName"] = pair.Value;
                        } break;
                    case ('V'):
                        {
                            argProperties["Provider"] = pair.Value;
                        } break;
                    case ('S'):
                        {
                            argProperties["InstanceName"] = pair.Value;
                        } break;
                    case ('U'):
                        {
                            argProperties["UserName"] = pair.Value;
                        } break;
                    case ('P'):
                        {
                            // Password is also stored under "NewPassword", a key added here by the
                            // indexer and absent from the defaults.
                            argProperties["Password"] = pair.Value;
                            argProperties["NewPassword"] = pair.Value;
                        } break;
                    case ('E'):
                        {
                            // -E and -p are flags: any value given with them is ignored and the
                            // property is set to "true".
                            argProperties["TrustedConnection"] = "true";
                        } break;
                    case ('d'):
                        {
                            argProperties["DbName"] = pair.Value;
                        } break;
                    case ('o'):
                        {
                            argProperties["LogOutputFile"] = pair.Value;
                            // The log file is opened as soon as -o is parsed, so Console output
                            // from the rest of the run goes to that file.
                            log.SetFile(argProperties["LogOutputFile"]);
                        } break;
                    case ('p'):
                        {
                            argProperties["PersistPassword"] = "true";
                        } break;
                    case ('r'):
                        {
                            argProperties["SrcRootRegistryName"] = pair.Value;
                        } break;
                    case ('s'):
                        {
                            argProperties["SrcRegistryKeyPath"] = pair.Value;
                        } break;
                    case ('R'):
                        {
                            argProperties["DestRootRegistryName"] = pair.Value;
                        } break;
                    case ('D'):
                        {
                            argProperties["DestRegistryKeyPath"] = pair.Value;
                        } break;
                }
            }
            // Switches were already applied above, so argProperties holds them even when this
            // returns false.
            return arguments.IsValidParameters(acceptedArgList, argProperties, acceptedArgs);
        }
            
        /// <summary>
        /// Shared by the static Main and ProcessArguments, and holds at most one open log file per
        /// run.
        /// </summary>
        public static LogOutput log = new LogOutput();
        /// <summary>
        /// Redirects Console output to a file opened for appending and closes it at the end of a
        /// verb.
        /// </summary>
        public class LogOutput
        {
            public StreamWriter sw;
            public FileStream fs;
            public LogOutput()
            {
            }
            /// <summary>
            /// An empty path leaves Console output unchanged. FileMode.Append creates the file if
            /// it is missing and otherwise writes after its existing content.
            /// </summary>
            public void SetFile( string logFile )
            {
                if( logFile.Length > 0 )
                {
                    fs = new FileStream(logFile, FileMode.Append);
                    sw = new StreamWriter(fs);
                    // From here, every Console.WriteLine writes to the buffered StreamWriter, so
                    // text may reach disk only when Close runs.
                    Console.SetOut(sw);
                }
            }
            /// <summary>
            /// Closing the StreamWriter also closes the FileStream beneath it. The fields are then
            /// cleared, so a second call does nothing.
            /// </summary>
            public void Close()
            {
                if( sw != null )
                {
                    sw.Close();
                    sw = null;
                    fs = null;
                }
            }

        }
    }
}
