/*
 * Keeps a flat list of cost objects and answers lookups over them and their activities and
 * resources. Each entry carries an Order and an Indent, so the hierarchy is implied by those
 * numbers rather than by nesting. SetParentStatus reads them to flag entries that have children,
 * and PBSTreeNode.BuildTree later relies on those flags. Lookups walk each cost object's
 * activities through GetAllActivitiesInOrder and match by Guid or by definition name, returning
 * either one Guid or a list that is empty when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;


namespace EMViewerLib.Domain
{
    public class PBSTreeList
    {
        /// <summary>
        /// Lookups here and in BuildTree select entries by their Order and Indent values, not by
        /// their position in this list.
        /// </summary>
        public List<PBSTreeCO> coList { get; set; }

        public PBSTreeList()
        {
            this.coList = new List<PBSTreeCO>();
        }

        /// <summary>
        /// Returns the Id of the first cost object whose activities include ActId; a miss throws
        /// instead of returning Guid.Empty.
        /// </summary>
        public Guid FindCOByActId(Guid ActId)
        {
            Guid retId = Guid.Empty;
            var items = coList.Where(x => x.DoesActivityExist(ActId));

            if (items.Count() < 1) throw (new Exception("Cost Object not found for ActivityId"));

            PBSTreeCO myCO = items.First();

            if (myCO != null) {
                retId = myCO.Id;
            }

            return retId;
        }

        /// <summary>
        /// Same lookup as FindCOByActId, matching on a resource Id instead; no match throws.
        /// </summary>
        public Guid FindCOByResId(Guid ResId)
        {
            Guid retId = Guid.Empty;
            var items = coList.Where(x => x.DoesResourceExist(ResId));

            if (items.Count() < 1) throw (new Exception("Cost Object not found for ActivityId"));

            PBSTreeCO myCO = items.First();

            if (myCO != null)
            {
                retId = myCO.Id;
            }

            return retId;
        }

        /// <summary>
        /// COId is not read; the cost object used is the first one holding ResId. Its activities
        /// are scanned in order and the Id of the last one holding the resource is kept, so if
        /// activities 2 and 5 both hold it, activity 5's Id is returned. Guid.Empty comes back when
        /// no activity matches.
        /// </summary>
        public Guid FindActByResId(Guid COId, Guid ResId)
        {
            Guid retId = Guid.Empty;
            var items = coList.Where(x => x.DoesResourceExist(ResId));

            if (items.Count() < 1) throw (new Exception("Cost Object not found for ResourceId"));

            PBSTreeCO myCO = items.First();

            foreach (PBSTreeAct act in myCO.GetAllActivitiesInOrder())
            {
                if (act.DoesResourceExist(ResId)) {
                    retId = act.Id;
                }
            }

            return retId;
           
        }

        public void ClearCOList()
        {
            coList.Clear();
        }

        public void AddCO(PBSTreeCO co)
        {
            coList.Add(co);
        }

        /// <summary>
        /// Flags a cost object as parent when some entry sits directly after it (Order + 1) and
        /// exactly one level deeper (Indent + 1). Example: Order 3 Indent 1 followed by Order 4
        /// Indent 2 flags the first. Flags are only ever set to true here, never cleared, and this
        /// must run before BuildTree.
        /// </summary>
        public void SetParentStatus(IEMVLog log)
        {
            foreach (PBSTreeCO co in coList)
            {
                if (coList.Where(q => q.Order == co.Order + 1 && q.Indent == co.Indent + 1).Count() > 0)
                {
                    log.AddMessage(String.Format("{0}, {1}, {2} is parent",co.Name,co.Order,co.Indent));
                    co.isParent = true;
                }
            }
        }

        /// <summary>
        /// Matches cost objects by DefinitionName but activities by Name, collecting every matching
        /// activity of every matching cost object.
        /// </summary>
        public List<Guid> GetActivitiesForCO(string coName, string actName)
        {
            List<Guid> retGuids = new List<Guid>();
            foreach (PBSTreeCO co in coList) {
                if (co.DefinitionName == coName) {
                    foreach (PBSTreeAct act in co.GetAllActivitiesInOrder()) {
                        if (act.Name == actName) {
                            retGuids.Add(act.Id);
                        }
                    }
                }
            }
            return retGuids;
        }

        /// <summary>
        /// Unlike GetActivitiesForCO, both levels match on DefinitionName, and the break keeps only
        /// the first matching activity per cost object. The list therefore holds at most one Id per
        /// matching cost object. Every comparison is written to the log.
        /// </summary>
        public List<Guid> GetActivitiesForCOByActDefName(string coName, string actDefName, IEMVLog log)
        {
            List<Guid> retGuids = new List<Guid>();
            foreach (PBSTreeCO co in coList)
            {
                log.AddMessage(String.Format("Comparing: {0} and {1} - InternalName: {2}", co.DefinitionName, coName, co.InternalName));
                if (co.DefinitionName == coName)
                {
                    foreach (PBSTreeAct act in co.GetAllActivitiesInOrder())
                    {
                        log.AddMessage(String.Format("Comparing: {0} and {1} - InternalName: {2}", act.DefinitionName, actDefName, act.InternalName));
                        if (act.DefinitionName == actDefName)
                        {
                            retGuids.Add(act.Id);
                            break;
                        }                    
                    }
                }
            }
            return retGuids;
        }

        /// <summary>
        /// Collects the Ids of resources whose definition name matches, under matching activities
        /// of matching cost objects; all three names must match exactly.
        /// </summary>
        public List<Guid> GetResourcesForCOByActAndResDefName(string coName, string actDefName, string resDefName)
        {
            List<Guid> retGuids = new List<Guid>();
            foreach (PBSTreeCO co in coList)
            {
                
                if (co.DefinitionName == coName)
                {
                    foreach (PBSTreeAct act in co.GetAllActivitiesInOrder())
                    {
                        if (act.DefinitionName == actDefName)
                        {
                            foreach (PBSTreeResource res in act.myRes)
                            {
                                if (res.DefinitionName == resDefName) retGuids.Add(res.Id);
                            }
                        }
                    }
                }
            }            

            return retGuids;
        }

        public List<Guid> GetResourceForCOByActAndResDefNameSupportWildcard(string coName, string actDefName, string resDefName)
        {
            List<Guid> retGuids = new List<Guid>();
            // A null or empty cost object name returns no results rather than acting as a
            // wildcard.
            if (String.IsNullOrEmpty(coName)) return retGuids;

            foreach (PBSTreeCO co in coList)
            {
                if (co.DefinitionName == coName)
                {
                    foreach (PBSTreeAct act in co.GetAllActivitiesInOrder())
                    {
                        // A null or empty activity name matches every activity of the cost object.
                        if (act.DefinitionName == actDefName || string.IsNullOrEmpty(actDefName) )
                        {
                            foreach (PBSTreeResource res in act.myRes)
                            {
                                // A null or empty resource name likewise takes every resource of
                                // the activity, so with both names empty every resource under the
                                // cost object is returned.
                                if (res.DefinitionName == resDefName || string.IsNullOrEmpty(resDefName)) retGuids.Add(res.Id);
                            }
                        }
                    }
                }
            }

            return retGuids;
        }
    }
}
