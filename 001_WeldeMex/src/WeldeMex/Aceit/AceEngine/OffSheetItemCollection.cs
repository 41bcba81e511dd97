/*
 * Enumerates off-sheet items over the iterator's own native copy of an item collection. The
 * constructor allocates that copy and fills it from Source, Reset checks the copy and drops the
 * cursor, and Dispose hands cleanup to DestroyCollection.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class OffSheetItemCollection : RiskSpecificationCollection, IEnumerable<IOffSheetItem>
    {
        /// <summary>
        /// 	Base class for IOffSheetItemIterator enumerator.
        /// </summary>
        public partial class OffSheetIteratorBase : IEnumerator<IOffSheetItem>
        {
            private unsafe NativeItemCollection* m_Collection;
            private unsafe std.NativeItemCursor* m_Current;
            public unsafe OffSheetIteratorBase ( NativeItemCollection* Source )
            {
                // Requests 16 bytes, and the same size is passed to delete if the copy fails.
                NativeItemCollection* tempAlloc52 = (NativeItemCollection*)Module1.@new( 16ul );
                bool constructed = false;
                NativeItemCollection* copy;
                try 
                {
                    copy = ( tempAlloc52 != null ) ? Module1.CopyNativeItemCollection( tempAlloc52, Source ) : null;
                    constructed = true;
                }
                finally
                {
                    // constructed is set only after the copy returns, so an exception from
                    // CopyNativeItemCollection frees the block here and then propagates; a null
                    // allocation skips both the copy and the free and leaves m_Collection null.
                    if( !constructed )
                    {
                        Module1.delete( (void*)tempAlloc52, 16ul );
                    }
                }
                m_Collection = copy;
                m_Current = null;
                GC.KeepAlive( this );
            }
            public virtual IOffSheetItem Current
            {
                get;
            }
            object System.Collections.IEnumerator.Current
            {
                get;
            }
            public virtual unsafe void  Reset()
            {
                // A zero in the copy's first 8 bytes marks the collection as stale, so Reset
                // throws instead of rewinding.
                if( 0 == Marshal.ReadInt64( (IntPtr)m_Collection, 0 ) )
                {
                    throw new InvalidOperationException( "Enumerator is older than variables collection." );
                }
                Module1.delete( (void*)m_Current, 8ul );
                m_Current = null;
                GC.KeepAlive( this );
            }
            protected virtual void  Dispose ( bool disposing )
            {
                if( disposing )
                {
                    DestroyCollection();
                }
            }
            public void Dispose ()
            {
                Dispose( true );
                GC.SuppressFinalize( this );

            }
        }
    }
}
