/*
 * Wraps a TruePlanning COM CostObjectDefinitions collection. The constructor binds its own runtime
 * wrapper to the COM object, and Items turns each element into a CostObjectDefinition wrapper.
 * Enumeration instead hands back the raw COM elements. Interface exposes the held COM reference.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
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
                public class CostObjectDefinitions : IEnumerable
                {
                    private readonly global::TruePlanningApi_16_4.CostObjectDefinitions costObjectDefinitions;

                    public CostObjectDefinitions(global::TruePlanningApi_16_4.CostObjectDefinitions costObjectDefinitions)
                    {
                        if (costObjectDefinitions != null)
                        {
                            // GetComInterfaceForObject adds a reference to the returned pointer.
                            // GetUniqueObjectForIUnknown then builds a separate runtime callable
                            // wrapper that is not shared with the caller's, and the finally block
                            // releases the extra reference even if the cast throws.
                            var pointer = Marshal.GetComInterfaceForObject(costObjectDefinitions,
                                     typeof(global::TruePlanningApi_16_4.CostObjectDefinitions));
                            try
                            {
                                this.costObjectDefinitions = (global::TruePlanningApi_16_4.CostObjectDefinitions)
                                    Marshal.GetUniqueObjectForIUnknown(pointer);
                            }
                            finally
                            {
                                Marshal.Release(pointer);
                            }
                        }
                        else
                        {
                            // A null argument leaves the field null, so Interface returns null.
                            this.costObjectDefinitions = null;
                        }
                    }

                    // This property is used internally to get back to the wrapped COM class interface.
                    public global::TruePlanningApi_16_4.CostObjectDefinitions Interface
                    {
                        get { return this.costObjectDefinitions; }
                    }

                    /// <summary>
                    /// Builds a new list on every read. Each COM element is cast and passed to the
                    /// wrapping constructor, which stores that reference as is. The second Cast
                    /// changes nothing, since Select already yields wrappers.
                    /// </summary>
                    public List<CostObjectDefinition> Items => costObjectDefinitions.Cast<global::TruePlanningApi_16_4.CostObjectDefinition>()
                        .Select(objectDefinition => new CostObjectDefinition(objectDefinition))
                        .Cast<CostObjectDefinition>()
                        .ToList();

                    #region Implementation of IEnumerable

                    public IEnumerator GetEnumerator()
                    {
                        // Yields the COM elements themselves, not the wrappers that Items
                        // produces.
                        return ((IEnumerable)costObjectDefinitions).GetEnumerator();
                    }

                    #endregion
                }
            }
        }
    }
}
