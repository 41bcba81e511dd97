/*
 * Acts as a childless tree node whose path lookup returns its own name only for its own id.
 */
using System;
using System.Collections.Generic;

namespace EMViewerLib.Domain
{
   public class PBSTreeLeaf: PBSTreeBase
   {
      public PBSTreeLeaf( PBSTreeCO co, IEMVLog inLog ):base(co,inLog)
      {  
      }

		public override List<PBSTreeBase> GetChildren()
		{
			return new List<PBSTreeBase>();
		}

		public override string GetPath( Guid Id, bool escapeDot )
		{
			if ( Id == myCO.Id ) {
				// With escapeDot, each dot gets a backslash, so "a.b" becomes "a\.b".
				if ( escapeDot )
					return myCO.Name.Replace( ".", @"\." );
				else
					return myCO.Name;
			} else
				return string.Empty;
		}

   }
}
