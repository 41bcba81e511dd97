/*
 * Iterates off-sheet items over a native copy of an item sequence that the iterator owns.
 * Construction copies Source into a new 16-byte block; Reset rejects a copy whose first 8 bytes
 * are zero and otherwise frees the cursor; disposing routes cleanup through DestroyCollection.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class OffSheetItemSequence : MilestoneProfileCollection, IEnumerable<IOffSheetItem>
    {
        /// <summary>
        /// 	Base class for IOffSheetItemIterator enumerator.
        /// </summary>
        public partial class OffSheetIteratorBase : IEnumerator<IOffSheetItem>
        {
            private unsafe NativeItemSequence* m_Collection;
            private unsafe std.NativeItemSequenceCursor* m_Current;
            public unsafe OffSheetIteratorBase ( NativeItemSequence* Source )
            {
                // The 16-byte request matches the size handed to delete in the failure path below.
                NativeItemSequence* tempAlloc = (NativeItemSequence*)Module1.@new( 16ul );
                bool constructed = false;
                NativeItemSequence* copy;
                try 
                {
                    copy = ( tempAlloc != null ) ? Module1.CopyNativeItemSequence( tempAlloc, Source ) : null;
                    constructed = true;
                }
                finally
                {
                    // True only if CopyNativeItemSequence threw, so a half-built copy never
                    // reaches m_Collection.
                    if( !constructed )
                    {
                        Module1.delete( (void*)tempAlloc, 16ul );
                    }
                }
                m_Collection = copy;
                m_Current = null;
                // Holds this object alive through the native calls above.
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
                if( 0 == Marshal.ReadInt64( (IntPtr)m_Collection, 0 ) )
                {
                    throw new InvalidOperationException( "Enumerator is older than variables collection." );
                }
                // m_Current may still be null here if no cursor was ever made, as the constructor
                // leaves it.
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
                // Runs the disposing path, then suppresses finalization because cleanup has
                // already been done.
                Dispose( true );
                GC.SuppressFinalize( this );

            }
        }
    }
}
