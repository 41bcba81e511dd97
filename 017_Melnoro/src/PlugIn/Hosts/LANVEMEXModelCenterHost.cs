using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ModelCenter;

namespace Melnoro.PlugIn.Hosts
{
    /// <summary>
    /// Bridges the plug-in to ModelCenter through the IModelCenter and IAddToModel objects. _mcVars
    /// holds the IVariable for each variable this host has created or restored.
    /// </summary>
    [Serializable()]
    public class LANVEMEXModelCenterHost : IPHXHost, IDisposable
    {
        /// <summary>
        /// keep all LANVEMEXVarInfo's in sync with the list of MCVars
        /// </summary>
        List<LANVEMEXVarInfo> _vars = new List<LANVEMEXVarInfo>();
        /// <summary>
        /// The getter returns the live list, so callers that add or remove entries change this
        /// host's list directly.
        /// </summary>
        public List<LANVEMEXVarInfo> vars
        {
            get
            {
                return _vars;
            }
            set
            {
                // The incoming entries are cloned, so later edits to the assigned list or its
                // items do not reach this host.
                _vars.Clear();
                foreach (LANVEMEXVarInfo v in value)
                {
                    _vars.Add(v.clone());
                }
            }
        }

        /// <summary>
        /// keeps track of the variables exposed at the top level assembly
        /// </summary>
        Dictionary<string, IVariable> _mcVars = new Dictionary<string, IVariable>();

        /// <summary>
        /// keeps track of any variables added by other plugin calls (like the Analyzer script Plugin)
        /// </summary>
        List<LANVEMEXVarInfo> _customVars = new List<LANVEMEXVarInfo>();
        public List<LANVEMEXVarInfo> CustomVars
        {
            get
            {
                return _customVars;
            }
            set
            {
                // The incoming entries are cloned, as in vars, so the caller's objects stay
                // separate from the ones kept here.
                _customVars.Clear();
                foreach (LANVEMEXVarInfo v in value)
                {
                    _customVars.Add(v.clone());
                }
            }
        }

        /// <summary>
        /// used by LanveMex_PlugInManager to access the native ModelCenter objects
        /// </summary>
        public IModelCenter mc;
        public IAddToModel atm;

        /// <summary>
        /// Both references are held until Dispose, which releases them through ReleaseComObject.
        /// </summary>
        public LANVEMEXModelCenterHost(IModelCenter mc, IAddToModel atm)
        {
            this.mc = mc;
            this.atm = atm;
        }

        /// <summary>
        /// retrieve an IVariable for the given name
        /// </summary>
        /// <param name="name">name of var (include ModelBuilder part of name relative to root assembly).  If name includes the root assmebly name, it will be stripped and ignored.</param>
        /// <returns>the IVariable</returns>
        IVariable _getMCVar(string name)
        {
            try
            {
                // Lookup is by exact key, and only names added by createVar or restoreVar are
                // found. A missing key becomes an exception that carries the name.
                return _mcVars[name];
            }
            catch (Exception e)
            {
                throw new Exception("Variable not found: '" + name + "'", e);
            }
        }

        /// <summary>
        /// return bool indicating if a var exists
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool exists(string name)
        {
            try
            {
                // This asks the component, not _mcVars, so a variable that exists but was never
                // created or restored here still returns true. Any exception from the lookup means
                // false.
                IVariable v = (IVariable)((IComponent)atm.getComponent()).getVariable(name);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private const string DATE_EPOCH_SECONDS = "EpSec";
        private const string DATE_YEAR_MONTH_DAY = "YYYY/MM/DD";
        private const string DATE_UTCG = "UTCG";

        public object getValue(string name)
        {
            IVariable v = _getMCVar(name);

            // Doubles with one of the three date formats are returned in their formatted text.
            // Every other variable uses toString.
            if (v.getType().Equals("double"))
            {
                IDoubleVariable dv = (IDoubleVariable)v;
                if (dv.format.Equals(DATE_EPOCH_SECONDS) || dv.format.Equals(DATE_YEAR_MONTH_DAY) || dv.format.Equals(DATE_UTCG))
                {
                    return dv.toFormattedString();
                }
            }
            return v.toString();
        }

        public string getValueAsString(string name)
        {
            IVariable v = _getMCVar(name);
            return v.toString();
        }

        /// <summary>
        /// set the value of a var
        /// </summary>
        /// <param name="v"></param>
        /// <param name="value"></param>
        public void setValue(LANVEMEXVarInfo v, Object value)
        {
            //Get the name of this variable
            IVariable mcVariable = (IVariable)((IComponent)atm.getComponent()).getVariable(v.name);

            // value must not be null, or ToString throws before anything is written.
            string s = value.ToString();
            if (v.type == LANVEMEXType.INTEGER || v.type == LANVEMEXType.INT)
            {
                if (s.Equals("0"))
                {
                    mcVariable.fromString("0" + s);
                    return;
                }
            }

            if (v.type.Equals(LANVEMEXType.FILE))
            {
                ((IFileVariable)mcVariable).fromFile(s);
            }
            else
            {
                //DateTimes are not straightforward, but this appears to work.  If units are lost, the date may need to be reset.
                mcVariable.fromString(s);
            }
        }

        /// <summary>
        /// set the value of the var
        /// </summary>
        /// <param name="varName"></param>
        /// <param name="value"></param>
        public void setValue(string varName, Object value)
        {
            // The type is read from the ModelCenter variable, not supplied by the caller, so the
            // parse matches the variable's real type.
            try
            {
                LANVEMEXVarInfo vi = new LANVEMEXVarInfo();
                vi.name = varName;
                IComponent component = (IComponent)atm.getComponent();
                IVariable mcVar = _getMCVar(varName);
                vi.typeString = mcVar.getType();

                switch (vi.type)
                {
                    case LANVEMEXType.FILE:
                        ((IFileVariable)mcVar).fromFile(value.ToString());
                        break;
                    case LANVEMEXType.DOUBLE:
                        ((IDoubleVariable)mcVar).fromFormattedString(value.ToString());
                        break;
                    case LANVEMEXType.INT:
                        ((IIntegerVariable)mcVar).fromFormattedString(value.ToString());
                        break;
                    default:
                        mcVar.fromString(value.ToString());
                        break;
                }
            }
            catch (Exception e)
            {
                // Every failure, including an unknown name, is rethrown with the name, the value
                // and the original message.
                throw new Exception("Failed to set value for " + varName + "\nValue: " + value.ToString() + "\n" + e.Message);
            }
        }

        public bool hasChanged(string name)
        {
            return _getMCVar(name).hasChanged;
        }

        public void clearHasChanged(string name)
        {
            _getMCVar(name).hasChanged = false;
        }

        public LANVEMEXVarInfo restoreVar(string name, bool isInput, String userData)
        {
            //All createVars are done through the component.  So, to restore the variable, we go back through the component.
            IComponent component;
            component = (IComponent)atm.getComponent();
            IVariable v = null;
            try
            {
                // A name the component cannot resolve makes this return null, and nothing is added
                // to vars or _mcVars.
                v = (IVariable)component.getVariable(name);
            }
            catch (Exception)
            {
                return null;
            }

            LANVEMEXVarInfo vi = LANVEMEXVarInfo.fromIVariable(v);
            vi.name = name;
            vi.state = (isInput) ? LANVEMEXState.INPUT : LANVEMEXState.OUTPUT;
            vi.userData = userData;
            // vars and _mcVars are updated together. Restoring a name already in _mcVars makes
            // Dictionary.Add throw ArgumentException after the entry has already been appended to
            // vars.
            vars.Add(vi);
            _mcVars.Add(vi.name, v);
            return vi;
        }

        public object nativeHost
        {
            get
            {
                return mc;
            }
        }

        /// <summary>
        /// create a ModelCenter var per <code>vi</code> 
        /// </summary>
        /// <param name="vi">the info needed to create the var</param>
        public void createVar(LANVEMEXVarInfo vi)
        {
            IVariable v = null;

            IBooleanArray bA;
            IBooleanVariable bV;
            IDoubleArray dA;
            IDoubleVariable dV;
            IFileVariable fV;
            IIntegerArray iA;
            IIntegerVariable iV;
            IStringArray sA;
            IStringVariable sV;

            // Group entries create no variable and are never added to _mcVars.
            if (vi.state != LANVEMEXState.GROUP)
            {
                //Determine if we are adding an Input or an Output variable    
                //MC demands that these match the requirement of the LANVEMEXType.            
                if (vi.state == LANVEMEXState.INPUT)
                {
                    //The nature of .NET on the Enums, we will need to answer not integer/int and then integer/int explicitly.
                    if (vi.type == LANVEMEXType.INTEGER || vi.type == LANVEMEXType.INT)
                    {
                        // Integers are created with 0, and a non-empty defaultValue is applied
                        // further down through fromFormattedString.
                        v = (IVariable)atm.addInput(vi.name, vi.typeString, 0);
                    }
                    else
                    {
                        v = (IVariable)atm.addInput(vi.name, vi.typeString, vi.defaultValue);
                    }
                }
                else
                {

                    //The nature of .NET on the Enums, we will need to answer not integer/int and then integer/int explicitly.
                    if (vi.type == LANVEMEXType.INTEGER || vi.type == LANVEMEXType.INT)
                    {
                        v = (IVariable)atm.addOutput(vi.name, vi.typeString, 0);
                    }
                    else
                    {
                        v = (IVariable)atm.addOutput(vi.name, vi.typeString, vi.defaultValue);
                    }
                }

                //Configure the variable based on its type.
                switch (vi.type)
                {
                    case LANVEMEXType.DOUBLE:

                        dV = (IDoubleVariable)v;

                        dV.units = vi.units;
                        dV.description = vi.description;

                        // An empty or whitespace bound clears it. Any other text goes to
                        // Double.Parse, which uses the current culture and throws FormatException
                        // on non-numeric text.
                        if (vi.upperBound.Trim() == "")
                        {
                            //This will clear any value assigned.  If we don't supply this, and a dialog was changing scripts (as is the case
                            //for converting .without.inverters -> .with.inverters, we could carry forward bounds.  Not good.
                            dV.clearUpperBound();
                        }
                        else
                        {
                            dV.upperBound = Double.Parse(vi.upperBound);
                        }

                        if (vi.lowerBound.Trim() == "")
                        {
                            //This will clear any value assigned.  If we don't supply this, and a dialog was changing scripts (as is the case
                            //for converting .without.inverters -> .with.inverters, we could carry forward bounds.  Not good.
                            dV.clearLowerBound();
                        }
                        else
                        {
                            dV.lowerBound = Double.Parse(vi.lowerBound);
                        }

                        dV.format = vi.format;
                        dV.enumValues = vi.enumValues;
                        dV.enumAliases = vi.enumAliases;
                       

                        //MC insisted that we put a blank on the wire, which will force an error.  So, we only call 
                        //fromFormattedString() if the defaultValue has something for us.
                        if (vi.defaultValue != "")
                        {
                            dV.fromFormattedString(vi.defaultValue);
                        }
                        break;

                    case LANVEMEXType.INT:

                        iV = (IIntegerVariable)v;

                        iV.units = vi.units;
                        iV.description = vi.description;


                        if (vi.upperBound.Trim() == "")
                        {
                            //This will clear any value assigned.  If we don't supply this, and a dialog was changing scripts (as is the case
                            //for converting .without.inverters -> .with.inverters, we could carry forward bounds.  Not good.
                            iV.clearUpperBound();
                        }
                        else
                        {
                            // Int32.Parse throws on text with a decimal point, such as "2.5", and
                            // on values beyond the Int32 range.
                            iV.upperBound = Int32.Parse(vi.upperBound);
                        }

                        if (vi.lowerBound.Trim() == "")
                        {
                            //This will clear any value assigned.  If we don't supply this, and a dialog was changing scripts (as is the case
                            //for converting .without.inverters -> .with.inverters, we could carry forward bounds.  Not good.
                            iV.clearLowerBound();
                        }
                        else
                        {
                            iV.lowerBound = Int32.Parse(vi.lowerBound);
                        }

                        iV.format = vi.format;
                        iV.enumValues = vi.enumValues;
                        iV.enumAliases = vi.enumAliases;

                        //MC insisted that we put a blank on the wire, which will force an error.  So, we only call 
                        //fromFormattedString() if the defaultValue has something for us.
                        if (vi.defaultValue != "")
                        {
                            iV.fromFormattedString(vi.defaultValue);
                        }

                        break;

                    case LANVEMEXType.BOOLEAN:

                        //No constraints available for Booleans
                        bV = (IBooleanVariable)v;
                        bV.description = vi.description;

                        break;

                    case LANVEMEXType.STRING:

                        //Set the constraints
                        sV = (IStringVariable)v;
                        sV.description = vi.description;
                        sV.enumValues = vi.enumValues;
                        sV.enumAliases = vi.enumAliases;

                        //MC insisted that we put a blank on the wire, which will force an error.  So, we only call 
                        //fromFormattedString() if the defaultValue has something for us.
                        if (vi.defaultValue != "")
                        {
                            sV.fromString(vi.defaultValue);
                        }

                        break;

                    case LANVEMEXType.FILE:

                        //The MC plugins will only deal with ASCII for the fileExtensions.  If we need commas, then we
                        //will have to come up with another solution to encode them, and then after the plugin call, decode
                        //them to rebuild the extensions.

                        fV = (IFileVariable)v;

                        fV.description = vi.description;

                        fV.fileExtension = vi.fileExtension;
                        fV.isBinary = vi.isBinary;

                        break;


                    case LANVEMEXType.DOUBLE_ARRAY:

                        dA = (IDoubleArray)v;

                        dA.numDimensions = vi.numDimensions;
                        dA.units = vi.units;
                        dA.description = vi.description;

                        // Array bounds follow the same rule: an empty bound clears the bound, and
                        // any other text is parsed.
                        if (vi.upperBound.Trim() == "")
                        {
                            dA.clearUpperBound();
                        }
                        else
                        {
                            dA.upperBound = Double.Parse(vi.upperBound);
                        }

                        if (vi.lowerBound.Trim() == "")
                        {
                            dA.clearLowerBound();
                        }
                        else
                        {
                            dA.lowerBound = Double.Parse(vi.lowerBound);
                        }

                        dA.format = vi.format;
                        dA.enumValues = vi.enumValues;
                        dA.enumAliases = vi.enumAliases;

                        break;

                    case LANVEMEXType.INT_ARRAY:

                        iA = (IIntegerArray)v;

                        iA.numDimensions = vi.numDimensions;
                        iA.units = vi.units;
                        iA.description = vi.description;

                        if (vi.upperBound.Trim() == "")
                        {
                            iA.clearUpperBound();
                        }
                        else
                        {
                            iA.upperBound = Int32.Parse(vi.upperBound);
                        }

                        if (vi.lowerBound.Trim() == "")
                        {
                            iA.clearLowerBound();
                        }
                        else
                        {
                            iA.lowerBound = Int32.Parse(vi.lowerBound);
                        }

                        iA.format = vi.format;
                        iA.enumValues = vi.enumValues;
                        iA.enumAliases = vi.enumAliases;

                        break;

                    case LANVEMEXType.BOOLEAN_ARRAY:

                        bA = (IBooleanArray)v;

                        bA.numDimensions = vi.numDimensions;
                        bA.description = vi.description;


                        break;

                    case LANVEMEXType.STRING_ARRAY:

                        sA = (IStringArray)v;

                        sA.numDimensions = vi.numDimensions;
                        sA.description = vi.description;

                        sA.enumValues = vi.enumValues;
                        sA.enumAliases = vi.enumAliases;

                        break;
                }

                // The variable is already on the component when this runs, so a duplicate name
                // throws here after the model has been changed.
                _mcVars.Add(vi.name, v);
            }
        }

        /// <summary>
        /// use atm to create a model center version of each var per (IPHXHost)this.vars 
        /// </summary>
        public void updateVars()
        {
            // Clearing first lets createVar re-add every name. Without it, a second call would
            // throw on the first duplicate key.
            _mcVars.Clear();
            foreach (LANVEMEXVarInfo vi in vars)
            {
                createVar(vi);
            }

            // Custom variables come after vars. A name present in both lists throws in createVar.
            foreach (LANVEMEXVarInfo vi in _customVars)
            {
                createVar(vi);
            }

            // The component is updated once, after all variables are configured.
            atm.updateComponent();
        }

        public void setAssociatedFile(String associatedFile)
        {
            IComponent component = (IComponent)atm.getComponent();
            component.AssociatedFiles = associatedFile;
        }

        public string getAssociatedFile()
        {
            IComponent component = (IComponent)atm.getComponent();
            return component.AssociatedFiles.ToString();
        }
        
        public string getModelDirectory()
        {
            return mc.modelDirectory;
        }

        /// <summary>
        /// Used to restore any analyzer script vars
        /// </summary>
        /// <returns></returns>
        public string RestrieveCustomVarsString()
        {
            // This returns null only when no scriptVars variable could be obtained.
            IStringVariable sv = getAnalyzerScriptVariable();
            if (sv != null)
            {
                return sv.value;
            }
            return null;
        }

        public void PreserveCustomVars()
        {
            IComponent component = (IComponent)atm.getComponent();
            IVariable var = null;            
            string buffer = null;

            //Get the new value of all the custom variables in this plug in (script file for analyzer plug in)
            foreach (LANVEMEXVarInfo info in _customVars)
            {
                var = (IVariable)component.getVariable(info.name);
                // Each custom variable becomes one line of the form
                // fullName=absoluteValue=type=isInput. For example, "Model.c.x=3.5=double=True"
                // ends with a newline. The buffer starts as null, and C# concatenation treats null
                // as empty.
                buffer += var.getFullName() + "=" + var.toStringAbsolute() + "=" + var.getType() + "=" + var.isInput().ToString() + "\n";
            }

            IStringVariable sv = getAnalyzerScriptVariable();
            if (sv != null)
            {
                // hide is set before the value is written. The clear-then-write order below is
                // part of that workaround.
                sv.hide = true;
                //compensate for ModelCenter quirk
                //if you don't do this, you can set hide to true and trick
                //ModelCenter into hiding its own "readOnly" variable.
                sv.fromString("");
                sv.fromString(buffer);
            }
        }

        /// <summary>
        /// access to the one thing we actually need to write
        /// </summary>
        /// <returns></returns>
        IStringVariable getAnalyzerScriptVariable()
        {
            IStringVariable sv = null;
            try
            {
                // The lookup uses the full name under Model, and any failure is swallowed so the
                // variable can be created below.
                sv = (IStringVariable)mc.getVariable("Model.scriptVars");
            }
            catch
            {

            }
            if (sv == null)
            {
                //if the lookup above failed, add the variable to the model
                sv = (IStringVariable)((IAssembly)mc.getModel()).addVariable("scriptVars", "string");
            }
            return sv;
        }

        public IntPtr hWnd
        {
            get
            {
                // The handle is re-read from ModelCenter on every access.
                return new IntPtr(mc.getHWND());
            }
        }

        public class LANVEMEXOwnerWnd : IWin32Window
        {
            private IntPtr _hWnd;

            public LANVEMEXOwnerWnd(IntPtr hWnd)
            {
                _hWnd = hWnd;
            }

            public IntPtr Handle
            {
                get
                {
                    return _hWnd;
                }
            }
        }

        public IWin32Window Window
        {
            get
            {
                // A new wrapper is made on each call. It only carries the handle and owns nothing.
                return new LANVEMEXOwnerWnd(hWnd);
            }
        }


        public string getRootName()
        {
            return ((IComponent)atm.getComponent()).getName();
        }

        public string getModelCenterInstallDir()
        {
            return mc.getModelCenterPath();
        }        

        /// <summary>
        /// Use the usual C# Dispose pattern to make sure no reference counts are left pending.
        /// </summary>
        ~LANVEMEXModelCenterHost()
        {
            // Runs with disposing false, but the same releases happen either way.
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The cached variables are released before the host objects. Any COM error is
            // swallowed so that neither Dispose nor the finalizer throws.
            try
            {
                foreach (var c in _mcVars.Values)
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(c);
                }

                if (mc != null)
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(mc);
                    mc = null;
                }

                if (atm != null)
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(atm);
                    atm = null;
                }
            }
            catch (Exception) { }
        }

        private bool disposed = false;
        public void Dispose()
        {
            // The flag makes repeated Dispose calls release nothing a second time.
            // SuppressFinalize keeps the finalizer from releasing again.
            if (!this.disposed)
            {
                this.Dispose(true);
                GC.SuppressFinalize(this);
                this.disposed = true;
            }
        }

        /// <summary>
        /// This hands out the held reference itself, which Dispose later releases.
        /// </summary>
        public IAddToModel getAddToModel()
        {
            return atm;
        }

        public void setIcon(string varGroup, int iconID)
        {            
            IComponent component = (IComponent)atm.getComponent();

            // varGroup is a dot-separated path walked from the component's top groups. For
            // example, "Inputs.Geometry" resolves Inputs, then Geometry inside it.
            string[] s = varGroup.Split('.');
            IGroup group = (IGroup)((IGroups)component.Groups).Item(s[0]);
            for (int i = 1; i < s.Length; i++)
            {
                group = (IGroup)((IGroups)group.Groups).Item(s[i]);
            }

            group.iconID = iconID;
        }
    }
}
