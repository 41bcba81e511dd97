/*
 * Keeps the list of external products and remembers one of them as the current selection.
 * GetDisplayInfo and SetCurrentProdctByName both match on Name and update that selection, and
 * GetCurrentExternalProduct returns it. ProcessExternalProcuctRequest only checks that the name
 * appears exactly once. ExternalProducts must be assigned before any lookup, because every method
 * walks _externalProds directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MvvmFoundation.Wpf;
using LaunchPadUtility;

namespace EMViewerViewModel.ViewModel
{
    public class ExternalProductViewModel : ObservableObject
    {
        #region Members

        private List<ExternalProduct> _externalProds;
        /// <summary>
        /// Stays null until a lookup finds a matching name. A failed lookup leaves the previous
        /// selection unchanged.
        /// </summary>
        private ExternalProduct curExtProduct;     // currently selected external product

        #endregion // Members

        #region Properties

        /// <summary>
        /// Gets or Sets the external products.
        /// </summary>
        public List<ExternalProduct> ExternalProducts
        {
            get { return _externalProds; }
            set
            {
                // This is a reference comparison, so assigning the same list instance again raises
                // no change notification.
                if (_externalProds != value)
                {

                    _externalProds = value;
                    RaisePropertyChanged("ExternalProducts");
                }
            }
        }
        #endregion // Properties

        #region public methods
        /// <summary>
        /// Selects the first match and returns its Name, DefaultName, ExePath and Extension in that
        /// order. Returns null when no name matches.
        /// </summary>
        public List<String> GetDisplayInfo(string productName)
        {
            foreach(ExternalProduct ep in _externalProds)
            {
                if (ep.Name == productName)
                {
                    curExtProduct = ep;
                    return (new List<string>() { ep.Name, ep.DefaultName, ep.ExePath, ep.Extension });
                }
            }
            return null;
        }

        public void ProcessExternalProcuctRequest(string prodName)
        {

            var result = from ExternalProduct p in _externalProds
                         where p.Name == prodName
                         select p;
            // Both zero matches and duplicates, for example two products with the same name, throw
            // here.
            if (result.Count<ExternalProduct>() != 1)
            {
                throw new Exception(string.Format("Selected product not found in product list: {0}", prodName));
            }
            if (result.First<ExternalProduct>() == null)
            {
                throw new Exception(string.Format("ExternalProduct array did not contain valid object: {0}", result.First<ExternalProduct>().ToString()));
            }
        }

        public ExternalProduct GetCurrentExternalProduct()
        {
            return curExtProduct;
        }

        public void SetCurrentProdctByName(string productName)
        {
            foreach (ExternalProduct ep in _externalProds)
            {
                // Unlike GetDisplayInfo, this keeps looping after a match, so with duplicate names
                // the last match becomes current.
                if (ep.Name == productName)
                {
                    curExtProduct = ep;
                }
            }
        }
        #endregion // public methods
    }
}
