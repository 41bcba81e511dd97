/*
 * Wraps a TruePlanning COM DataSet. It holds the given reference directly, without building a new
 * runtime wrapper, and exposes it through Interface. GetGrid forwards a grid request to the COM
 * object and turns any failure into a reported error and a null result.
 */
using System;
using System.Drawing.Design;
using EvroRix;
using TruePlanningApi_16_4;

namespace Obrovia_RBAC_Importer_Engine
{
	namespace TruePlanning
	{
		namespace Data
		{
			namespace ActiveX
			{
                public class DataSet
                {
                    private readonly global::TruePlanningApi_16_4.DataSet dataSet;

                    // This constructor is used by the other classes
                    // to wrap other types of COM classes.
                    public DataSet(global::TruePlanningApi_16_4.DataSet dataSet)
                    {
                        if (dataSet != null)
                        {
                            this.dataSet = dataSet;
                        }
                        else
                        {
                            this.dataSet = null;
                        }
                    }

                    // This property is used internally to get back to the wrapped COM class interface.
                    public global::TruePlanningApi_16_4.DataSet Interface
                    {
                        get { return this.dataSet; }
                    }

                    /// <summary>
                    /// The result is dynamic, so members of the returned grid are bound at run
                    /// time, and callers must check for null before use.
                    /// </summary>
                    public dynamic GetGrid(int gridIndex)
                    {
                        try
                        {
                            return dataSet.GetGrid(gridIndex);
                        }
                        catch (Exception e)
                        {
                            // The exception text goes to Common.ProcessException with Abort
                            // priority, then null is returned instead of rethrowing.
                            Common.ProcessException("DataSet.GetGrid() - " + e, ProcessPriority.Abort);
                            return null;
                        }
                    }
                }
            }
		}
	}
}
