using System;
using System.Runtime.InteropServices;
using TruePlanningApi_16_4;

namespace Obrovia_RBAC_Importer_Engine
{
    namespace TruePlanning
    {
        namespace Data
        {
            namespace ActiveX
            {
                public class CostObjectDefinition : ICloneable
                {

                    private readonly global::TruePlanningApi_16_4.CostObjectDefinition costObjectDefinition;

                    /// <summary>
                    /// This overload takes the wrapper type itself, not the COM interface, and
                    /// rebuilds a fresh runtime callable wrapper for the COM interface of the
                    /// object passed in.
                    /// </summary>
                    public CostObjectDefinition(global::Obrovia_RBAC_Importer_Engine.TruePlanning.Data.ActiveX.CostObjectDefinition costObjectDefinition)
                    {
                        // Clone the COM instance, so that we know the instance 
                        // won't be changed unnecessarily by user code outside this
                        // scope.
                        IntPtr unknown = Marshal.GetComInterfaceForObject(costObjectDefinition.Interface,
                            typeof(global::TruePlanningApi_16_4.CostObjectDefinition));
                        try
                        {
                            this.costObjectDefinition = (global::TruePlanningApi_16_4.CostObjectDefinition)
                                Marshal.GetUniqueObjectForIUnknown(unknown);
                        }
                        finally
                        {
                            Marshal.Release(unknown);
                        }
                    }

                    // This constructor is used by the other classes
                    // to wrap other types of COM classes.
                    public CostObjectDefinition(global::TruePlanningApi_16_4.CostObjectDefinition costObjectDefinition)
                    {
                        // A null argument is kept as null; Name and IsParent then throw on access.
                        if (costObjectDefinition != null)
                        {
                            this.costObjectDefinition = costObjectDefinition;
                        }
                        else
                        {
                            this.costObjectDefinition = null;
                        }
                    }

                    // This property is used internally to get back to the wrapped COM class interface.
                    public global::TruePlanningApi_16_4.CostObjectDefinition Interface
                    {
                        get { return this.costObjectDefinition; }
                    }

                    /// <summary>
                    /// Each read goes through to the COM object, so the value reflects its current
                    /// state rather than a copy taken at construction.
                    /// </summary>
                    public string Name => costObjectDefinition.Name;

                    public bool IsParent => costObjectDefinition.IsParent;

                    /// <summary>
                    /// The copy shares the same COM reference, so both instances read the same
                    /// underlying definition.
                    /// </summary>
                    public object Clone()
                    {
                        return MemberwiseClone();
                    }
                }
            }
        }
    }
}
