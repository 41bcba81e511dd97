using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;

namespace WeldeMex.Aceit.Util.Wpf
{
    /// <summary>
    /// ObservableCollection<T> provides methods for adding, inserting, and removing a range of items in the collection as well as
    /// convenience methods for synchronizing the collection, moving items, removing all items, and for FindIndex and FindLastIndex.
    /// ObservableCollection also provides optional support for raising PropertyChanged events from the collection's items.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class ObservableCollection<T> : System.Collections.ObjectModel.ObservableCollection<T>, IDisposable
        where T : class
    {
        /// <summary>
        /// Set after the first Dispose call so repeated calls do nothing.
        /// </summary>
        private bool mHasDisposed = false;

        /// <summary>
        /// Raised before a change is applied, and only while RaisesCollectionChanging is true.
        /// </summary>
        public event Action<object, NotifyCollectionChangedEventArgs> CollectionChanging;
        public event PropertyChangedEventHandler ItemPropertyChanged;

        #region Public members

        /// <summary>
        /// Constructor.
        /// </summary>
        public ObservableCollection() { }

        /// <summary>
        /// Constructor taking a list of items to copy into this collection.
        /// </summary>
        /// <param name="items"></param>
        public ObservableCollection(params T[] items)
            : base(items)
        { }

        /// <summary>
        /// Constructor taking an enumerable source of items that will be copied into this collection.
        /// </summary>
        public ObservableCollection(IEnumerable<T> collection)
            : base(collection)
        { }

        /// <summary>
        /// Constructor taking a handler to receive the PropertyChanged events for this 
        /// collection and/or for any items in the collection.  Does not automatically mean that
        /// PropertyChanged events are raised based on property changes from within collection items;
        /// use the RaisesItemPropertyChanged property for that.  Constructing with a
        /// handler only provides a built-in handler that can act on all such
        /// PropertyChanged events coming from this collection and its items.  When the handler is 
        /// provided, PropertyChanged is implicitly enabled.
        /// </summary>
        public ObservableCollection(PropertyChangedEventHandler onItemPropertyChanged)
        {
            // Subscribes the handler to the PropertyChanged event of each item implementing
            // INotifyPropertyChanged, now and as items are added.
            AddItemPropertyChangedHandler(onItemPropertyChanged);
        }

        /// <summary>
        /// Controls whether a collection will raise PropertyChanged events when a property of one of 
        /// the items in the collection changes.
        /// </summary>
        public bool RaisesItemPropertyChanged
        {
            get
            {
                // The collection's own forwarder is tracked in the same list as external handlers;
                // delegate equality makes Contains find it.
                return mPropertyChangedHandlers.Contains(OnItemPropertyChanged);
            }
            set
            {
                if (value && !mPropertyChangedHandlers.Contains(OnItemPropertyChanged))
                {
                    AddItemPropertyChangedHandler(OnItemPropertyChanged);
                }
                else if (!value && mPropertyChangedHandlers.Contains(OnItemPropertyChanged))
                {
                    RemoveItemPropertyChangedHandler(OnItemPropertyChanged);
                }
            }
        }

        /// <summary>
        /// Controls whether this collection does its own raising of the CollectionChanging
        /// event.  Note that this is not part of the CollectionChanged/INotifyCollectionChanged interface.
        /// </summary>
        public bool RaisesCollectionChanging { get; set; }

        /// <summary>
        /// Controls whether a collection logs single-item collection-changed events as Action=Add or Action=Reset for AddRange, InsertRange, RemoveRange, RemoveAll, Sort
        /// </summary>
        /// <remarks>
        /// Setting this false in conditions where an observer expects Action=Add events may cause the observer to ignore such events even if the number of new items added is 1.
        /// </remarks>
        public bool SupportsBulkCollectionActions { get; set; }

        /// <summary>
        /// Controls whether this collection disposes of its items (if they implement the IDisposable interface) upon removal or clearing of the collection.
        /// </summary>
        public bool DisposesItems { get; set; }

        /// <summary>
        /// AddItemPropertyChangedHandler adds ONLY item changed-object specific event handlers from the PropertyChanged event of all items in this collection.
        /// </summary>
        public void AddItemPropertyChangedHandler(PropertyChangedEventHandler handler)
        {
            if (handler != null && !mPropertyChangedHandlers.Contains(handler))
            {
                mPropertyChangedHandlers.Add(handler);
                // Existing items get the new handler at once; later additions get it via
                // AddHandlers in the add paths.
                AddHandlers(this, new[] { handler });
            }
        }

        /// <summary>
        /// RemoveItemPropertyChangedHandler removes ONLY item changed-object specific event handlers from the PropertyChanged event of all items in this collection.
        /// </summary>
        public void RemoveItemPropertyChangedHandler(PropertyChangedEventHandler handler)
        {
            if (handler != null && mPropertyChangedHandlers.Contains(handler))
            {
                // Handlers are detached from items before the list entry is dropped, so no item
                // keeps a handler the list no longer knows.
                RemoveHandlers(this, new[] { handler });
                mPropertyChangedHandlers.Remove(handler);
            }
        }

        #region Collection Addition Methods

        /// <summary>
        /// AddRange adds a sequence of items to the end sequentially and raises a collection-changed notification upon completion.
        /// </summary>
        public void AddRange(params T[] items)
        {
            AddRange(items.AsEnumerable());
        }

        /// <summary>
        /// AddRange adds an enumeration of items to the end sequentially and raises a collection-changed notification upon completion.
        /// </summary>
        public void AddRange(IEnumerable<T> items)
        {
            // Null or empty input raises no events at all.
            if (items != null && items.Any())
            {
                // Use a materialized list of items, to avoid complex scenarios.
                T[] itemlist = items.ToArray();

                // If this collection raises CollectionChanging events, raise such event.
                if (RaisesCollectionChanging)
                {
                    // A Reset is sent for multi-item changes unless SupportsBulkCollectionActions
                    // is set, because many WPF views throw on range Add args.
                    if (SupportsBulkCollectionActions || itemlist.Count() == 1)
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, itemlist, this.Count));
                    }
                    else
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                }

                // Writing to Items bypasses InsertItem, so per-item events are skipped and one
                // combined notification is raised below.
                IList<T> MyItems = this.Items; // Avoids repeat access to 'Items' property

                int originalCount = this.Count;
                foreach (T x in itemlist)
                {
                    MyItems.Add(x);
                }

                if (this.Count > originalCount)
                {
                    // Notify handlers for items added, if any.
                    if (mPropertyChangedHandlers.Count > 0)
                    {
                        AddHandlers(itemlist, mPropertyChangedHandlers);
                    }

                    // Events for builtin Collection Changed and PropertyChanged.
                    if (SupportsBulkCollectionActions || this.Count - originalCount == 1)
                    {
                        // The start index is the old Count, e.g. adding 3 to a list of 5 reports
                        // index 5.
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, itemlist, originalCount));
                    }
                    else
                    {
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                    // Items is not raised as changed; only Count is.
                    base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));
                }
            }
        }

        /// <summary>
        /// AddIfNotNothing adds an item to the collection ONLY if it is not null.
        /// </summary>
        public void AddIfNotNothing(T item)
        {
            // base.Add still routes through InsertItem, so the usual single-item events fire.
            if (item != null)
                base.Add(item);
        }

        #endregion //End Collection Addition Methods

        #region Collection Insertion Methods

        /// <summary>
        /// InsertRange places a list of new items in the collection starting at the specified insertionIndex sequentially.
        /// </summary>
        /// <param name="insertionIndex">Specifies the index at which to start inserting items.  If insertionIndex == this.Count, it results in an add at end.</param>
        /// <param name="items">Specifies the items to insert.</param>
        public void InsertRange(int insertionIndex, IEnumerable<T> items)
        {
            // An index beyond Count makes the call a no-op; a negative index reaches Items.Insert.
            if (items != null && items.Any() && insertionIndex <= this.Count)
            {
                T[] itemlist = items.ToArray();
                if (RaisesCollectionChanging)
                {
                    if (SupportsBulkCollectionActions || itemlist.Count() == 1)
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, itemlist, insertionIndex));
                    }
                    else
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                }

                IList<T> MyItems = this.Items; // Avoids repeat access to 'Items' property

                int iteminsertcount = 0;
                foreach (T x in itemlist)
                {
                    // Each item goes after the last inserted one, so the block keeps its order,
                    // e.g. inserting [a, b] at 2 puts a at 2 and b at 3.
                    MyItems.Insert(insertionIndex + iteminsertcount, x);
                    iteminsertcount++;
                }

                if (iteminsertcount > 0)
                {
                    // Notify handlers for items added, if any.
                    if (mPropertyChangedHandlers.Count > 0)
                    {
                        AddHandlers(itemlist, mPropertyChangedHandlers);
                    }

                    // Events for builtin Collection Changed and PropertyChanged.
                    if (SupportsBulkCollectionActions || iteminsertcount == 1)
                    {
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, itemlist, insertionIndex));
                    }
                    else
                    {
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                    base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));
                }
            }
        }
        #endregion //End Insertion Methods

        #region Collection Removal Methods

        /// <summary>
        /// RemoveRange removes a sequence of items from the collection and can dispose of said items if DisposesItems is true.
        /// </summary>
        public void RemoveRange(IEnumerable<T> items)
        {
            if (items != null && items.Any())
            {
                // Use a materialized list of items, to avoid complex scenarios.
                T[] itemlist = items.ToArray();

                // If changing event is raised, raise it here.
                if (RaisesCollectionChanging)
                {
                    if (SupportsBulkCollectionActions || itemlist.Count() == 1)
                    {
                        // The changing event lists every requested item, even ones not in the
                        // collection.
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, itemlist));
                    }
                    else
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                }

                IList<T> MyItems = this.Items;

                int originalCount = this.Count;
                List<T> removeditems = new List<T>();
                foreach (T x in itemlist)
                {
                    // Items not present are skipped; duplicates in the input remove one occurrence
                    // each.
                    if (MyItems.Remove(x))
                        removeditems.Add(x);
                }

                // If nothing was present, no events are raised.
                if (this.Count < originalCount)
                {
                    // Notify handlers for items removed, if any.
                    if (mPropertyChangedHandlers.Count > 0)
                    {
                        // Handlers cover every requested item, including ones that
                        // were not in the collection.
                        RemoveHandlers(itemlist, mPropertyChangedHandlers);
                    }

                    // Events for builtin Collection Changed and PropertyChanged.
                    if (SupportsBulkCollectionActions || this.Count - originalCount == -1)
                    {
                        // The Remove args carry no index.
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removeditems));
                    }
                    else
                    {
                        base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                    base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));

                    if (DisposesItems)
                    {
                        DisposeItems(removeditems.Where(x => !MyItems.Contains(x)).Distinct());
                    }
                }
            }
        }

        /// <summary>
        /// RemoveRange removes a contiguous range of items from the collection starting at the specified index.
        /// The range is clipped to the collection, and the removed items are disposed of if DisposesItems is true.
        /// </summary>
        public void RemoveRange(int start, int count)
        {
            // Start must be inside the list; count is clipped, e.g. start 8, count 5 on 10 items
            // removes indexes 8 and 9.
            if (start >= 0 && start <= this.Count - 1 && count >= 1)
            {
                int end = Math.Min(start + count - 1, this.Count - 1);
                List<T> removeitems = new List<T>();

                for (int i = start; i <= end; i++)
                {
                    removeitems.Add(this[i]);
                }

                if (RaisesCollectionChanging)
                {
                    if (SupportsBulkCollectionActions || removeitems.Count == 1)
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removeitems, start));
                    }
                    else
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                }

                // Get this once to build resulting list all at once.
                IList<T> MyItems = this.Items;
                // Removing from the end backwards keeps lower indexes valid during the loop.
                for (int ri = end; ri >= start; ri--)
                {
                    MyItems.RemoveAt(ri);
                }

                // Notify handlers for items removed, if any.
                if (mPropertyChangedHandlers.Count > 0)
                {
                    RemoveHandlers(removeitems, mPropertyChangedHandlers);
                }

                if (SupportsBulkCollectionActions || removeitems.Count == 1)
                {
                    base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removeitems, start));
                }
                else
                {
                    base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                }
                base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));

                if (DisposesItems)
                {
                    DisposeItems(removeitems);
                }
            }
        }

        /// <summary>
        /// RemoveAll removes all items that match the method provided in match, and optionally disposes of the removed items via disposeItems.
        /// </summary>
        /// <param name="match">Method that returns true for items that should be removed.</param>
        /// <param name="disposeItems">If true, disposes of the removed items as long as they support IDisposable.  If false, will not dispose of the removed items. If NULL, follows the setting in DisposesItems.</param>
        public List<T> RemoveAll(Predicate<T> match, bool? disposeItems = default)
        {
            // Gather up matching items..
            List<T> items = new List<T>();
            // Matches are gathered first, because removing while enumerating Items would
            // invalidate the enumerator.
            foreach (T x in this.Items)
            {
                if (match(x))
                {
                    items.Add(x);
                }
            }

            if (items.Count > 0)
            {
                // If changing event is raised, raise it here.
                if (RaisesCollectionChanging)
                {
                    if (SupportsBulkCollectionActions || items.Count == 1)
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, items));
                    }
                    else
                    {
                        OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    }
                }

                // Avoid repeat access to the Items property
                IList<T> MyItems = this.Items;
                foreach (T x in items)
                {
                    // Remove takes the first equal item, so duplicate references are removed once
                    // per match.
                    MyItems.Remove(x);
                }

                // Notify handlers for items removed, if any.
                if (mPropertyChangedHandlers.Count > 0)
                {
                    RemoveHandlers(items, mPropertyChangedHandlers);
                }

                if (SupportsBulkCollectionActions || items.Count == 1)
                {
                    base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, items));
                }
                else
                {
                    base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                }
                base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));

                // An explicit argument overrides DisposesItems; null falls back to it.
                if ((disposeItems.HasValue && disposeItems.Value) ||
                    (!disposeItems.HasValue && DisposesItems))
                {
                    DisposeItems(items);
                }
            }
            return items;
        }

        /// <summary>
        /// Wrapper around RemoveAll with true predicate, to remove all items from the collection.
        /// </summary>
        public void RemoveAll()
        {
            Predicate<T> match = delegate (T x) { return true; };
            // Passing default gives a null bool?, so DisposesItems decides disposal.
            RemoveAll(match, default);
        }

        #endregion //End Removal Methods

        /// <summary>
        /// FindIndex returns the index of the first item to cause the method provided in match to return true in the collection.
        /// Returns negative 1 if there were no items that matched.
        /// </summary>
        public int FindIndex(Predicate<T> match)
        {
            IList<T> MyItems = this.Items;
            for (int i = 0; i <= this.Count - 1; i++)
            {
                if (match(MyItems[i]))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// FindLastIndex returns the index of the last item to cause the method provided in match to return true in the collection.
        /// Returns negative 1 if there were no items that matched.
        /// </summary>
        public int FindLastIndex(Predicate<T> match)
        {
            IList<T> MyItems = this.Items;
            for (int i = this.Count - 1; i >= 0; i--)
            {
                if (match(MyItems[i]))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Copies the items in the source list to this collection.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="synchronize">When false, the target collection is simply cleared and reset with the items from source.  When true, a move, insert and delete operation is performed to synchronize items in the same relative positions.  This results in a smaller number of collection changed notifications.</param>
        public void Copy(IList<T> source, bool synchronize)
        {
            if (source == null || source.Count == 0)
            {
                // Clear routes to ClearItems, which may dispose items when DisposesItems is set.
                Clear();
            }
            else if (Count == 0)
            {
                AddRange(source);
            }
            else if (!synchronize)
            {
                // A full reset through the enumerable overload raises a single Reset.
                Copy(source);
            }
            else
            {
                int i = 0;

                // Each step either fixes position i and advances, or removes the item at i;
                // reference comparison is used.
                while (i < source.Count && i < Count)
                {
                    // Items are in the same position, continue...
                    if (this[i] == source[i])
                    {
                        i++;
                        continue;
                    }

                    // If the target item is not found, remove at position i...
                    if (source.IndexOf(this[i]) == -1)
                    {
                        // Removing shifts the next item into i, so i is not advanced.
                        RemoveAt(i);  // Is always at position i;
                        continue;
                    }

                    // Get the current position of the target...
                    int curPos = this.IndexOf(source[i]);
                    // A source item not in the target gets -1 and is inserted, as does one already
                    // placed earlier.
                    if (curPos < i)
                    {
                        Insert(i, source[i]);
                    }
                    else
                    {
                        Move(curPos, i);
                    }
                    i++;
                }

                // Source or Target list has been exhausted...
                RemoveRange(source.Count, this.Count - source.Count);
                AddRange(source.Skip(this.Count));
            }
        }

        /// <summary>
        /// Copies the items in the source enumerable to this collection.
        /// </summary>
        /// <param name="source"></param>
        public bool Copy(IEnumerable<T> source)
        {
            T[] sources = source != null ? source.ToArray() : null;

            // Sequence comparison avoids a Reset when the contents already match in order.
            if ((sources != null && !this.SequenceEqual(sources)) ||
                (sources == null && this.Count > 0))
            {
                // If changing collection event is supported, raise it here.
                if (RaisesCollectionChanging)
                {
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                }

                // Get this once to avoid performance issues.
                IList<T> MyItems = this.Items;

                // Don't remove this from the events, due to performance..
                // Just replace all the items and raise reset when done.
                RemoveHandlers(MyItems, mPropertyChangedHandlers);

                // Before clearing the list, handle if disposing removed items..
                if (DisposesItems)
                {
                    // Only items that are not kept are disposed; with a null source all are
                    // disposed.
                    DisposeItems(MyItems.Except(sources ?? new T[0]));
                }

                // Clear and copy as a block..
                MyItems.Clear();
                if (sources != null)
                {
                    foreach (T x in sources)
                        MyItems.Add(x);
                }

                // Handlers are reattached to all current items, including ones that were kept.
                AddHandlers(MyItems, mPropertyChangedHandlers);

                // Events for builtin Collection Changed and PropertyChanged.
                base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                base.OnPropertyChanged(new PropertyChangedEventArgs("Count"));

                return true;
            }
            else
            {
                // Same source items, nothing to do..
                return false;
            }
        }

        /// <summary>
        /// Copies all of the items in the current ObservableCollection to the target list's collection
        /// by first clearing it out, and then adding each item.  This is NOT an Add/AddRange operation, so no PropertyChanging or CollectionChanging events
        /// are raised, and DisposesItems is ignored.
        /// </summary>
        public void CopyTo(IList target)
        {
            if (target != null)
            {
                // The target is cleared even when this collection is empty.
                target.Clear();
                foreach (T x in this)
                {
                    target.Add(x);
                }
            }
        }

        /// <summary>
        /// Raises a CollectionChanged event with the Reset action, in case special Sort, ItemsSource, or by-position item changes are done to the items list outside of regular collection methods.
        /// </summary>
        public void RaiseCollectionReset()
        {
            base.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Uses an internal default comparer to sort the collection.
        /// </summary>
        public void Sort(bool synchronize = false)
        {
            // Types without IComparable<T> are left unsorted without error.
            if (typeof(IComparable<T>).IsAssignableFrom(typeof(T)))
            {
                // OrderBy is stable, so equal items keep their relative order.
                var sorted = this.OrderBy(x => x).ToList();
                Copy(sorted, synchronize);
            }
        }

        /// <summary>
        /// Converts the elements of the current ObservableCollection<T1> to another type, and returns
        /// the converted collection in target.
        /// </summary>
        public List<TOutput> ConvertAll<TOutput>(Func<T, TOutput> converter)
        {
            if (converter == null)
                throw new ArgumentNullException($"{nameof(converter)} is null");

            List<TOutput> target = new List<TOutput>();

            foreach (T x in this)
            {
                target.Add(converter(x));
            }

            return target;
        }

        /// <summary>
        /// ForEach performs the specified action on each element of the current collection, starting
        /// at the head of the collection and continuing through the tail.
        /// </summary>
        /// <param name="action">The Action<T> to perform on each element of the current collection.</param>
        public void ForEach(Action<T> action)
        {
            if (action == null)
                throw new ArgumentNullException($"{nameof(action)} is null");

            foreach (var x in this)
            {
                action(x);
            }
        }

        /// <summary>
        /// Allows for safe suppression of the CollectionChanged event by other classes.
        /// </summary>
        /// <remarks>
        /// Use with the using keyword to ensure proper release of the suppression.
        /// </remarks>
        /// <example>
        /// using (ObCollection.SuppressNotify(ColHandler)) { do code };
        /// </example>
        public SuppressNotifyCollectionChangedToken SuppressNotify(System.Collections.Specialized.NotifyCollectionChangedEventHandler handler)
        {
            // The handler stays detached until the returned token is disposed.
            return new SuppressNotifyCollectionChangedToken(this, handler);
        }

        /// <summary>
        /// IDisposable.Dispose to trigger this collection's dispose handler and
        /// cleanup.
        /// </summary>

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion //End Public Members

        #region Protected Members
        /// <summary>
        /// Wraps the builtin event handler with an internal one, so that we can redirect item property changed events
        /// coming from individual items.
        /// </summary>
        void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (ItemPropertyChanged != null)
            {
                // The event is raised with this collection as sender and the name prefixed, e.g.
                // "Total" becomes "Item.Total".
                ItemPropertyChanged(this, new PropertyChangedEventArgs("Item." + e.PropertyName));
            }
        }

        protected override void ClearItems()
        {
            // Clearing an empty collection raises no events.
            if (this.Count > 0)
            {
                if (RaisesCollectionChanging)
                {
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                }

                if (mPropertyChangedHandlers.Count > 0)
                {
                    RemoveHandlers(this, mPropertyChangedHandlers);
                }

                if (DisposesItems)
                {
                    // Items are disposed before the list is cleared, while they can still be
                    // enumerated.
                    DisposeItems(this);
                }

                base.ClearItems();
            }
        }

        protected override void InsertItem(int index, T item)
        {
            // Out-of-range indexes skip the extra work; the base call below then throws.
            if (index >= 0 && index <= this.Count)
            {
                // Raises changing event if someone is listening..
                if (RaisesCollectionChanging)
                {
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item, index));
                }

                // Notify handlers for any new items, if any.
                if (mPropertyChangedHandlers.Count > 0)
                {
                    AddHandlers(new[] { item }, mPropertyChangedHandlers);
                }
            }
            // InsertItem is called through all additions..
            base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            if (index >= 0 && index < this.Count)
            {
                // Raises changing event if someone is listening..
                if (RaisesCollectionChanging)
                {
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, this[index], index));
                }

                // Notify handlers for items removed, if any.
                if (mPropertyChangedHandlers.Count > 0)
                {
                    RemoveHandlers(new[] { this[index] }, mPropertyChangedHandlers);
                }

                // Disposal happens before the base removal raises CollectionChanged, so observers
                // see an already disposed item.
                if (DisposesItems)
                {
                    DisposeItems(new[] { this[index] });
                }
            }

            // RemoveItem is called through all removals..
            base.RemoveItem(index);
        }

        protected override void SetItem(int index, T item)
        {
            if (index >= 0 && index < this.Count)
            {
                // Raises changing event if someone is listening..
                if (RaisesCollectionChanging)
                {
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, item, this[index], index));
                }

                // Notify handlers for items removed, if any.
                if (mPropertyChangedHandlers.Count > 0)
                {
                    RemoveHandlers(new[] { this[index] }, mPropertyChangedHandlers);
                }

                // Only dispose if replacing the item..
                if (DisposesItems && this[index] != item)
                {
                    DisposeItems(new[] { this[index] });
                }

                if (mPropertyChangedHandlers.Count > 0)
                {
                    // Notify handlers for any new items, if any.
                    AddHandlers(new[] { item }, mPropertyChangedHandlers);
                }
            }

            // SetItem is called through all item replacements..
            base.SetItem(index, item);
        }

        protected override void MoveItem(int oldIndex, int newIndex)
        {
            if (oldIndex >= 0 && oldIndex < this.Count &&
                newIndex >= 0 && newIndex < this.Count)
            {
                // Raises changing event if something is listening..
                if (RaisesCollectionChanging)
                {
                    // Move args take the new index before the old one.
                    OnCollectionChanging(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Move, this[oldIndex], newIndex, oldIndex));
                }
            }

            // MoveItem is called through all movements of items within the collection..
            base.MoveItem(oldIndex, newIndex);
        }

        protected virtual void OnCollectionChanging(NotifyCollectionChangedEventArgs e)
        {
            if (CollectionChanging != null)
            {
                CollectionChanging(this, e);
            }
        }

        /// <summary>
        /// Adds a set of PropertyChangedEventHandlers to a set of items.
        /// </summary>
        private void AddHandlers(IEnumerable<T> items, IEnumerable<PropertyChangedEventHandler> handlers)
        {
            foreach (var x in items)
            {
                if (x is INotifyPropertyChanged)
                {
                    foreach (var hndx in handlers)
                    {
                        (x as INotifyPropertyChanged).PropertyChanged += hndx;
                    }
                }
            }
        }

        /// <summary>
        /// Removes a set of PropertyChangedEventHandlers from a set of items.
        /// </summary>
        private void RemoveHandlers(IEnumerable<T> items, IEnumerable<PropertyChangedEventHandler> handlers)
        {
            foreach (var x in items)
            {
                if ((x is INotifyPropertyChanged))
                {
                    foreach (var hndx in handlers)
                    {
                        (x as INotifyPropertyChanged).PropertyChanged -= hndx;
                    }
                }
            }
        }

        /// <summary>
        /// Attemps to dispose of all the items in a given collection.
        /// </summary>
        private void DisposeItems(System.Collections.IEnumerable items)
        {
            foreach (var disposeitem in items)
            {
                if (disposeitem is IDisposable)
                {
                    ((IDisposable)disposeitem).Dispose();
                }
            }
        }

        /// <summary>
        /// Override from IDisposable.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!mHasDisposed)
            {
                if (disposing)
                {
                    RemoveHandlers(this, mPropertyChangedHandlers);
                    if (DisposesItems)
                    {
                        DisposeItems(this);
                    }
                    // base.ClearItems skips the overridden ClearItems, so items are not disposed a
                    // second time and no changing event is raised.
                    base.ClearItems();
                }
            }
            // Set even when disposing is false, which makes later calls no-ops.
            mHasDisposed = true;
        }
        #endregion

        /// <summary>
        /// Internal variable for keeping the handlers in this collection.
        /// </summary>
        System.Collections.Generic.List<PropertyChangedEventHandler> mPropertyChangedHandlers = new System.Collections.Generic.List<PropertyChangedEventHandler>();
    }

    /// <summary>
    /// SuppressNotifyCollectionChangedToken is used to ensure that a ItemsChanged event handler won't be
    /// triggered more than necessary, as is commonly the case with ItemsControls that change the
    /// Items collection when the IEnumerable source changes.
    /// </summary>
    public class SuppressNotifyCollectionChangedToken : IDisposable
    {
        public SuppressNotifyCollectionChangedToken(System.Collections.Specialized.INotifyCollectionChanged collection, System.Collections.Specialized.NotifyCollectionChangedEventHandler handler)
        {
            // A null collection or handler makes the token do nothing, including on Dispose.
            if (collection != null && handler != null)
            {
                // Unregister the event..
                collection.CollectionChanged -= handler;

                // Keep the collection and handler saved for re-register..
                mCollection = collection;
                mHandler = handler;
            }
        }

        public void Dispose()
        {
            if (mCollection != null && mHandler != null)
            {
                mCollection.CollectionChanged += mHandler;
                // Fields are cleared so a second Dispose does not subscribe the handler twice.
                mCollection = null;
                mHandler = null;
            }
        }

        private System.Collections.Specialized.INotifyCollectionChanged mCollection;
        private System.Collections.Specialized.NotifyCollectionChangedEventHandler mHandler;
    }
}
