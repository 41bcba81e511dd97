using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Melnoro.PlugIn;
using Melnoro.PlugIn.Forms;
using Melnoro.PlugIn.Hosts;

namespace Melnoro.CAD
{
    /// <summary>
    /// The plug-in's setup window: the CAD file, the variables the component exposes, the variable
    /// picker (PHXCADSelectVarsForm) and the options (PHXCADOptionsForm).
    /// </summary>
    public class PHXCADPlugInForm : LANVEMEXBaseForm
    {
        private PHXCADSession _cadSession;
        private readonly LANVEMEXModelCenterHost _mcHost;
        private readonly PHXCADPlugInSettings _settings;
        private readonly PlugInMetaData.IPlugInMetaData _metadata;
        private readonly Label _fileLabel = new Label();
        private readonly ListBox _varList = new ListBox();
        private readonly Button _selectButton = new Button();
        private readonly Button _optionsButton = new Button();

        public PHXCADPlugInForm(PHXCADSession cadSession, LANVEMEXModelCenterHost host, PHXCADPlugInSettings settings, PlugInMetaData.IPlugInMetaData metadata)
            : base(host)
        {
            _cadSession = cadSession;
            _mcHost = host;
            _settings = settings;
            _metadata = metadata;
            Text = cadSession.toolName;
            _fileLabel.Dock = DockStyle.Top;
            _varList.Dock = DockStyle.Fill;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32 };
            _selectButton.Text = "Select Variables...";
            _selectButton.AutoSize = true;
            _selectButton.Click += (s, e) => selectVariables();
            _optionsButton.Text = "Options...";
            _optionsButton.Click += (s, e) => editOptions();
            buttons.Controls.AddRange(new Control[] { _selectButton, _optionsButton });
            Controls.AddRange(new Control[] { _varList, _fileLabel, buttons });
            _refresh();
        }

        public PHXCADSession cadSession
        {
            set { _cadSession = value; }
        }

        /// <summary>While a run is going on the setup cannot be changed.</summary>
        public bool busy
        {
            set { _selectButton.Enabled = _optionsButton.Enabled = !value; }
        }

        /// <summary>Lets the user pick CAD variables; the picked ones become the component's variables.</summary>
        public DialogResult selectVariables()
        {
            using (var form = new PHXCADSelectVarsForm(_cadSession, _mcHost.getRootName(), _mcHost.vars, _metadata))
            {
                DialogResult result = form.ShowDialog(this);
                if (result == DialogResult.OK)
                {
                    foreach (PHXCADVarInfo vi in form.checkedVars)
                        if (!_mcHost.vars.Exists(v => v.userData == vi.userData))
                            _mcHost.createVar(vi);
                    _refresh();
                }
                return result;
            }
        }

        /// <summary>Edits the plug-in options; OK writes them to the settings.</summary>
        public DialogResult editOptions()
        {
            using (var form = new PHXCADOptionsForm(_settings, _cadSession))
            {
                DialogResult result = form.ShowDialog(this);
                _refresh();
                return result;
            }
        }

        private void _refresh()
        {
            _fileLabel.Text = _settings.fileName;
            _varList.Items.Clear();
            foreach (LANVEMEXVarInfo vi in _mcHost.vars)
                _varList.Items.Add(vi.name + " (" + vi.stateString + ")");
        }
    }
}
