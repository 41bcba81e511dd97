/*
 * Wraps a TruePlanning application and its API support object: it lists connections and the
 * projects reachable through one, opens a project from a file or a server session, and reads a
 * grid view of a project into a DataSet. Project holds the one open project; OpenProject closes
 * any previous project first, and callers close it themselves when done.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningApi_16_4;
using System.Windows.Forms;
using System.IO;

namespace TruePlannerPlugIn
{
    public partial class TruePlanner
    {
        public TPApiSupport_16_4.TPApiSupport TPApiSupport
        {
            get { return _tpApiSupport; }
            set { _tpApiSupport = value; }
        }
        public TruePlanningApi_16_4.Application Application
        {
            get { return _app; }
            set { _app = value; }
        }
        public Project Project
        {
            get { return _project; }
            set { _project = value; }
        }

        private TruePlanningApi_16_4.Application _app;
        private Project _project;

        public TruePlanner()
        {
            _project = null;
            _app = new TruePlanningApi_16_4.Application();

            _tpApiSupport = new TPApiSupport_16_4.TPApiSupport();

        }

        /// <summary>
        /// Logs into the named connection, copies each project's name and owner, then logs out;
        /// with no application or no login the list comes back empty.
        /// </summary>
        public List<TrueProject> getProjectList(Login login)
        {
            var list = new List<TrueProject>();

            if (_app == null || login == null)
            {
                return list;
            }
            var session = _app.Login(login.ConnectionName);
            foreach (Project p in session.Projects)
            {
                var loc = new TrueProject(p.Name, p.OwnerName);
                list.Add(loc);
            }
            session.Logout();

            return list;
        }

        /// <summary>
        /// Opens the project, sets ProjectToken in the grid options to its Id, fetches the data and
        /// closes the project again, leaving Project null. Errors are shown in a message box and
        /// come back as a null result instead of being thrown.
        /// </summary>
        public System.Data.DataSet GetViewData(Login login, ProjectRecord projectRecord, GridOptions gridOptions)
        {
            try
            {
                OpenProject(login, projectRecord);
                if (_project == null)
                {
                    throw new Exception("Project \"" + projectRecord.ProjectName + "\" can not open!");
                }
                gridOptions.SetFeatureValue("ProjectToken", this._project.Id.ToString());
                var ds = _tpApiSupport.GetDataSet(_app, gridOptions);

                _project.Close();
                _project = null;
                return ds;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return null;
            }
        }

        public List<string> GetConnectionNameList() {
            var list = new List<string>();
            foreach (Connection connection in _app.Connections.Cast<Connection>().OrderBy(q => q.Name)) {
                list.Add(connection.Name);
            }
            return list;
        }
            
        /// <summary>
        /// A null login or record returns at once and leaves the current project as it is. An empty
        /// Owner means ProjectName is a file path; otherwise the project is looked up by name and
        /// owner in a session on the login's connection, and no match leaves Project null without
        /// an error.
        /// </summary>
        public void OpenProject(Login login, ProjectRecord projectRecord)
        {
            if (login == null || projectRecord == null)
            {
                return;
            }

            if (_project != null)
            {
                _project.Close();
            }

            _project = null;
            try
            {
                if (projectRecord.Owner == "")
                {
                    if (System.IO.File.Exists(projectRecord.ProjectName))
                    {
                        _project = _app.OpenProject(projectRecord.ProjectName, null, null);
                    }
                    else
                    {
                        throw new Exception("Project file doesn't exist: " + projectRecord.ProjectName);
                    }
                }
                else
                {
                    var session = _app.Login(login.ConnectionName);
                    foreach (Project p in session.Projects)
                    {
                        if (p.Name == projectRecord.ProjectName && p.OwnerName == projectRecord.Owner)
                        {
                            _project = p;
                            _project.Open();
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure clears Project and rethrows as a plain Exception carrying only the
                // message.
                _project = null;
                throw new Exception(ex.Message);
            }
        }
    }
}
