/*
 * Walks off-sheet items over its own native copy of an item list: the constructor copies Source
 * into a fresh 16-byte block, Reset checks that copy and clears the 8-byte cursor, and
 * Dispose(true) passes cleanup to DestroyCollection.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class OffSheetItemList : MatrixCollection, IEnumerable<IOffSheetItem>
    {
        /// <summary>
        /// 	Base class for IOffSheetItemIterator enumerator.
        /// </summary>
        public partial class OffSheetIteratorBase : IEnumerator<IOffSheetItem>
        {
            private unsafe NativeItemList* m_Collection;
            private unsafe std.NativeItemListCursor* m_Current;
            public unsafe OffSheetIteratorBase ( NativeItemList* Source )
            {
                NativeItemList* tempAlloc = (NativeItemList*)Module1.@new( 16ul );
                bool constructed = false;
                NativeItemList* copy;
                try 
                {
                    // A null block gives a null copy without calling CopyNativeItemList.
                    copy = ( tempAlloc != null ) ? Module1.CopyNativeItemList( tempAlloc, Source ) : null;
                    constructed = true;
                }
                finally
                {
                    // Reached only when the copy threw, since constructed is set right after it;
                    // the block is freed and the exception continues to the caller.
                    if( !constructed )
                    {
                        Module1.delete( (void*)tempAlloc, 16ul );
                    }
                }
                m_Collection = copy;
                m_Current = null;
                // Keeps this object reachable until the native work above finishes.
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
                // The cursor is freed with size 8 and nulled, so the iterator is back to having no
                // cursor, as after construction.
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
