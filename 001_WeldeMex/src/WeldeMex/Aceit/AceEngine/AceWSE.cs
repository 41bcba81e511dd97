/*
 * These classes put managed wrappers around native engine objects: milestone profiles, matrices,
 * group seeds and lists of each. Most of them hold a pointer to a native structure and an
 * m_IsPersonal flag, which IsLinked reports inverted. Dispose() calls Dispose(true), which runs a
 * class-specific destructor method, and then suppresses finalization. The two collection classes
 * implement RemoveItem and FindItem by passing the key straight to the inherited Remove and Find.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Data.SqlClient;
using System.Collections.ObjectModel;



namespace WeldeMex.Aceit.AceEngine
{
    public partial class MilestoneProfile : NativeNotifier, ICollection, IOffSheetItem, IDisposable
    {
        /// <summary>
        /// This is a fixed limit of 100, and every read returns the same value.
        /// </summary>
        public static unsafe int MaxNameLength
        {
            get { return 100; }
        }

        #region Members

        /// <summary>
        /// The flag starts as false, so IsLinked returns true unless something sets this field.
        /// </summary>
        bool m_IsPersonal = false;

        #endregion

        #region Implementation

        /// <summary>
        /// The destructor runs only when disposing is true, so a call with false releases nothing
        /// here.
        /// </summary>
        protected unsafe virtual void
        Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                TMSProfileDestructor();
            }
        }

        public void Dispose()
        {
            // Cleanup runs first, and only then is finalization suppressed. A second finalizer
            // pass therefore never repeats the destructor.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Returning false follows the ICollection contract, which means callers must lock SyncRoot
        /// themselves before sharing the collection between threads.
        /// </summary>
        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return false; }
        }

        /// <summary>
        /// The instance itself is the lock object, so any code that locks this object contends for
        /// the same lock.
        /// </summary>
        public virtual object SyncRoot
        {
            get { return this; }
        }

        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

        /// <summary>
        /// The bool is marshaled as a single byte to match the native return type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool RemoveEmptyMilestones()
        {
            // The native profile pointer is cast to the pointer type that the native function's
            // parameter expects.
            bool result = Module1.TMSProfile_RemoveEmptyMilestones((TMilestoneDates*)m_MilestoneProfile);
            // KeepAlive keeps this wrapper reachable until the native call has returned, so the
            // collector cannot treat it as dead while its pointer is still in use.
            GC.KeepAlive(this);
            return result;
        }

        #endregion

        #region Native Methods

        /// <summary>
        /// The pointer stays null until it is assigned.
        /// </summary>
        private unsafe TMSProfile* m_MilestoneProfile = null;

        /// <summary>
        /// Internal iterator whose work is done in native code.
        /// </summary>
        public partial class Iterator : IEnumerator, IDisposable
        {
            #region Implementation


            /// <summary>
            /// This follows the same pattern as the outer class: the iterator's destructor runs
            /// only when disposing is true.
            /// </summary>
            protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
                if (disposing)
                {
                    Iterator_Destructor();
                }
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            public virtual object Current
            {
                set { }
            }

            #endregion

            #region Members

            long m_CreateTime;

            #endregion

            #region Native Members

            private unsafe RawRecordAs* m_Milestones;

            private unsafe std.MilestoneIterator* m_CurMilestone;
            private bool IsFirstTime;
            #endregion
        }

        #endregion
    }

    public partial class MilestoneProfileCollection2 : OffSheetItemSequence, IOffSheetItemCollection, IDisposable
    {

        #region Implementation

        /// <summary>
        /// The key is passed unchanged to the inherited Remove, which satisfies
        /// IOffSheetItemCollection.
        /// </summary>
        public virtual void
        RemoveItem(String ItemKey)
        {
            Remove(ItemKey);
        }

        /// <summary>
        /// The result is whatever Find returns for the key, typed as IOffSheetItem.
        /// </summary>
        public virtual IOffSheetItem
        FindItem(String ItemKey)
        {
            return Find(ItemKey);
        }

        /// <summary>
        /// The list destructor is called only on explicit disposal.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                TMSProfileListDestructor();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

        bool m_IsPersonal = false;

        private unsafe TMSProfileList* m_MSProfileList;
    }

    /// <summary>
    /// This class wraps a TMatrix, whose job it is to map 'pure' coordinates unto 'display' coordinates
    /// and vice versa.  The reason such a mapping is necessary is because in a user's report a region
    /// might comprise 2 columns and one row.  However, internally, that region may be represented by
    /// 2 references to one column and 2 references to the other, or some such scenario.  In essence,
    /// number of references in cells != number of cells.
    /// </summary>
    public partial class Matrix : NotifyingEntry, IOffSheetItem, IDisposable
    {
        /// <summary>
        /// This builds "#Description". The column names carry a '#' prefix, while the matching
        /// captions hold the display text without it.
        /// </summary>
        public static unsafe String DescriptionColumnName = new string(new char[] {
	            ('#'), ('D'), ('e'), ('s'), ('c'), ('r'), ('i'), ('p'),
	            ('t'), ('i'), ('o'), ('n')
	        });

        public static unsafe String DescriptionColumnCaption = new string(new char[] {
	            ('D'), ('e'), ('s'), ('c'), ('r'), ('i'), ('p'), ('t'),
	            ('i'), ('o'), ('n')
	        });

        /// <summary>
        /// This builds "#CDetail"; its caption below is "Cost Detail".
        /// </summary>
        public static unsafe String CostDetailColumnName = new string(new char[] {
	            ('#'), ('C'), ('D'), ('e'), ('t'), ('a'), ('i'), ('l')
	        });

        public static unsafe String CostDetailColumnCaption = new string(new char[] {
	            ('C'), ('o'), ('s'), ('t'), (' '), ('D'), ('e'), ('t'),
	            ('a'), ('i'), ('l')
	        });

        /// <summary>
        /// Describes user wants :  Matrix View or List View
        /// </summary>
        public enum TableTypeEnum
        {
            ///<summary>Matrix View</summary>
            FY_Dependent,
            ///<summary>List View</summary>
            FY_Independent
        }

        #region Implementation

        /// <summary>
        /// The matrix destructor runs only when disposing is true.
        /// </summary>
        protected virtual void
        Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                MatrixDestructor();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

        /// <summary>
        /// The values take 0 and 1 from their declaration order, so reordering them would change
        /// any stored numbers.
        /// </summary>
        public enum ColumnPropertyNameEnum
        {
            ///<summary>The property is Width.</summary>
            Width,
            ///<summary>The property is Column Type.</summary>
            ColumnType
        }

        /// <summary>
        /// Text, CostDetail and Data are 0, 1 and 2 in that order, and inserting a member in the
        /// middle would shift the later values.
        /// </summary>
        public enum ColumnTypeEnum
        {
            ///<summary>Column is text.</summary>
            Text,
            ///<summary>Column is cost detail.</summary>
            CostDetail,
            ///<summary>Column is data.</summary>
            Data
        }

        #endregion

        #region Members
        bool m_IsPersonal = false;
        /// <summary>
        /// This pointer refers to the native TMatrix that this wrapper represents.
        /// </summary>
        private unsafe TMatrix* m_Matrix;

        #endregion
    }

    /// <summary>
    /// Collection of all TMatrix's the user has opened.
    /// </summary>
    public partial class MatrixCollection2 : OffSheetItemList, IOffSheetItemCollection, IDisposable
    {
        #region Implementation

        /// <summary>
        /// The key is forwarded unchanged to the inherited Remove.
        /// </summary>
        public virtual void
        RemoveItem(String ItemKey)
        {
            Remove(ItemKey);
        }

        /// <summary>
        /// This returns Find's result for the key.
        /// </summary>
        public virtual IOffSheetItem
        FindItem(String ItemKey)
        {
            return Find(ItemKey);
        }

        /// <summary>
        /// The matrix list destructor runs only on explicit disposal.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                MatrixListDestructor();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

        bool m_IsPersonal = false;
        unsafe private TMatrixList* m_MatrixList;
    }

    public partial class GroupSeed : NotifyingRecord, IDisposable
    {
        #region Implementation

        /// <summary>
        /// The named-seed destructor is called only when disposing is true.
        /// </summary>
        protected unsafe virtual void
        Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                TNamedSeedDestructor();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

        /// <summary>
        /// The pointer type is nested inside TRandomSeedList, so each seed refers to an entry of a
        /// native seed list.
        /// </summary>
        private unsafe TRandomSeedList.TNamedSeed* m_GroupSeed;
        bool m_IsPersonal = false;

        #endregion
    }

    public partial class GroupSeedCollection2 : GroupSeedCollection, IDisposable
    {
        #region Members
        private unsafe TRandomSeedList* m_GroupSeedList;
        #endregion

        /// <summary>
        /// The seed list destructor runs only on explicit disposal, just as it does in the other
        /// wrappers.
        /// </summary>
        protected unsafe virtual void
        Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                RandomSeedListDestructor();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        bool m_IsPersonal = false;

        /// <summary>
        /// IsLinked returns the inverse of m_IsPersonal, which defaults to false, so it reads true
        /// until that field is changed.
        /// </summary>
        public bool IsLinked
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return !m_IsPersonal; }
        }

    }
}
