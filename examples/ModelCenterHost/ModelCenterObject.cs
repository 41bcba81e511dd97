// ModelCenter's side of the plug-in interfaces, as this example host plays it: the application, the
// component a plug-in fills (its IAddToModel and IComponent) and the component's variables. Each is a
// proxy for the ModelCenter interfaces; the members a plug-in calls are answered here, any other throws.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace ModelCenterHost
{
    public abstract class ModelCenterObject : RealProxy, IRemotingTypeInfo
    {
        protected readonly Dictionary<string, object> properties = new Dictionary<string, object>();

        protected ModelCenterObject(Type type) : base(type)
        {
        }

        public object Proxy
        {
            get { return GetTransparentProxy(); }
        }

        public string TypeName { get; set; }

        public bool CanCastTo(Type fromType, object o)
        {
            return fromType.Namespace == "ModelCenter";
        }

        /// <summary>Answers one call; returns false where the object has no such member.</summary>
        protected abstract bool Call(string name, object[] args, out object result);

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object result;
            try
            {
                if (!Call(call.MethodName, call.Args, out result))
                {
                    if (call.MethodName.StartsWith("set_"))
                    {
                        properties[call.MethodName.Substring(4)] = call.Args[0];
                        result = null;
                    }
                    else if (call.MethodName.StartsWith("get_"))
                    {
                        // Metadata never set reads as empty.
                        Type type = ((MethodInfo)call.MethodBase).ReturnType;
                        if (!properties.TryGetValue(call.MethodName.Substring(4), out result))
                            result = type == typeof(string) ? "" : type.IsValueType ? Activator.CreateInstance(type) : null;
                    }
                    else
                        throw new NotSupportedException("ModelCenter host: " + call.MethodName);
                }
            }
            catch (Exception e)
            {
                return new ReturnMessage(e, call);
            }
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    /// <summary>The application: its window, the model folder, the licence server, variables by full name.</summary>
    public class ModelCenterApplication : ModelCenterObject
    {
        private readonly IntPtr _hWnd;
        private readonly string _modelDirectory;
        public readonly ModelCenterComponent Component;

        public ModelCenterApplication(IntPtr hWnd, string modelDirectory, string componentName)
            : base(typeof(ModelCenter.IModelCenter))
        {
            _hWnd = hWnd;
            _modelDirectory = modelDirectory;
            Component = new ModelCenterComponent(componentName);
        }

        protected override bool Call(string name, object[] args, out object result)
        {
            result = null;
            switch (name)
            {
                case "getHWND": result = _hWnd.ToInt32(); return true;
                case "get_modelDirectory": result = _modelDirectory; return true;
                case "get_appFullPath": result = Assembly.GetEntryAssembly().Location; return true;
                case "getModelCenterPath": result = AppDomain.CurrentDomain.BaseDirectory; return true;
                // The licence server here hands out no licence.
                case "checkout": throw new COMException("No license available for feature " + args[0]);
                case "getVariable":
                    string fullName = (string)args[0];
                    string prefix = Component.Name + ".";
                    result = Component.Variable(fullName.StartsWith(prefix) ? fullName.Substring(prefix.Length) : fullName).Proxy;
                    return true;
                default: return false;
            }
        }
    }

    /// <summary>The component: what the plug-in adds to the model (IAddToModel) and the component itself (IComponent).</summary>
    public class ModelCenterComponent : ModelCenterObject
    {
        public readonly string Name;
        public readonly Dictionary<string, ModelCenterVariable> Variables = new Dictionary<string, ModelCenterVariable>();

        public ModelCenterComponent(string name) : base(typeof(ModelCenter.IAddToModel))
        {
            Name = name;
            properties["AssociatedFiles"] = "";
        }

        public ModelCenterVariable Variable(string name)
        {
            ModelCenterVariable variable;
            if (!Variables.TryGetValue(name, out variable))
                throw new COMException("Variable not found: " + name);
            return variable;
        }

        protected override bool Call(string name, object[] args, out object result)
        {
            result = null;
            switch (name)
            {
                case "getComponent": result = Proxy; return true;
                case "getName": result = Name; return true;
                case "getFullName": result = Name; return true;
                case "getVariable": result = Variable((string)args[0]).Proxy; return true;
                case "addInput":
                case "addOutput":
                    string varName = (string)args[0];
                    ModelCenterVariable variable;
                    if (!Variables.TryGetValue(varName, out variable))
                    {
                        Variables[varName] = variable = new ModelCenterVariable(this, varName, (string)args[1], name == "addInput");
                        variable.Value = Convert.ToString(args[2], System.Globalization.CultureInfo.InvariantCulture);
                    }
                    result = variable.Proxy;
                    return true;
                case "updateComponent": return true;
                default: return false;
            }
        }
    }

    /// <summary>A variable of the component: its type, direction, value, metadata, and whether an input changed since the plug-in last read it.</summary>
    public class ModelCenterVariable : ModelCenterObject
    {
        private readonly ModelCenterComponent _component;
        public readonly string Name;
        public readonly string Type;
        public readonly bool IsInput;
        public string Value = "";

        public ModelCenterVariable(ModelCenterComponent component, string name, string type, bool isInput)
            : base(typeof(ModelCenter.IVariable))
        {
            _component = component;
            Name = name;
            Type = type;
            IsInput = isInput;
        }

        /// <summary>Sets the value as the user does in ModelCenter: an input is marked changed.</summary>
        public void SetByUser(string value)
        {
            Value = value;
            properties["hasChanged"] = IsInput;
        }

        protected override bool Call(string name, object[] args, out object result)
        {
            result = null;
            switch (name)
            {
                case "getName": result = Name; return true;
                case "getFullName": result = _component.Name + "." + Name; return true;
                case "getType": result = Type; return true;
                case "isInput":
                case "isInputToComponent": result = IsInput; return true;
                case "toString":
                case "toStringAbsolute":
                case "toFormattedString":
                case "get_value": result = Value; return true;
                case "fromString":
                case "fromFormattedString":
                case "fromFile":
                case "set_value": Value = Convert.ToString(args[0], System.Globalization.CultureInfo.InvariantCulture); return true;
                case "hasUpperBound": result = properties.ContainsKey("upperBound"); return true;
                case "hasLowerBound": result = properties.ContainsKey("lowerBound"); return true;
                case "clearUpperBound": properties.Remove("upperBound"); return true;
                case "clearLowerBound": properties.Remove("lowerBound"); return true;
                default: return false;
            }
        }
    }
}
