/*
 * Turns the manager's list of estimate names into bindable EstimateDetails items and tracks which
 * one the user picked. The constructor sends the credentials to the manager before loading the
 * list, so the list is fetched once at construction. Selection arrives as a grid row index and is
 * read back by name.
 */
namespace BOEMaxInt.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Windows;


    using BOEMaxInt.BL;
    using BOEMaxInt.Domain;
    using LaunchPadUtility;
    using MvvmFoundation.Wpf;

    /// <summary>
    /// ViewModel Class for the Estimates
    /// </summary>
    public class SelectEstimateViewModel : ObservableObject
    {
        // PRIVATE MEMBER VARIABLES
        //////////////////////////////////////////////////////////////////
        private ObservableCollection<EstimateDetails> _estimates;
        /// <summary>
        /// Used by the constructor to load estimates; replacing it later does not reload Estimates.
        /// </summary>
        private IBOEMaxEstimateManager _iBOEMaxManager;
        private string userName;
        private string password;
        //////////////////////////////////////////////////////////////////

        // Exposed Properties
        ///////////////////////////////////////////////////////////////
        /// <summary>
        /// Exposes the current selection for the ui to bind to
        /// </summary>
        public EstimateDetails _curEstimate
        {
            get;
            // Changed only by the constructor and SetCurrentSelectedItem.
            private set;
        }
        ///////////////////////////////////////////////////////////////

        /// <summary>
        /// Constructor for the ViewModel
        /// </summary>
        public SelectEstimateViewModel(IBOEMaxEstimateManager iBOEMax, string inUserName, string inPassword)
        {
            userName = inUserName;
            password = inPassword;
            _iBOEMaxManager = iBOEMax;
            // Must come before GetEstimateList below, which queries this manager.
            _iBOEMaxManager.SetBOEMaxCredentials(userName, password);
            _estimates = new ObservableCollection<EstimateDetails>(GetEstimateList());
            _curEstimate = null;
        }

        /// <summary>
        /// Exposes the Available Estimates to the view.
        /// </summary>
        /// <value>Helper</value>
        public ObservableCollection<EstimateDetails> Estimates
        {
            get { return _estimates; }
        }

        /// <summary>
        /// Sets the CurSelectedItem
        /// </summary>
        public void SetCurrentSelectedItem(int index)
        {
            // Out-of-range indexes clear the selection. For example, -1 from a cleared grid gives
            // null, and index 3 with 3 items also gives null.
            if (index < 0 || index >= _estimates.Count)
            {
                _curEstimate = null;
                return;
            }
            _curEstimate = _estimates[index];
        }

        private List<EstimateDetails> GetEstimateList()
        {
            // A null manager makes the constructor throw.
            if(_iBOEMaxManager == null)
            {
                throw new Exception("Invalid BOEMaxEstimateManager class provided to ViewModel");
            }

            List<string> resultList = _iBOEMaxManager.GetEstimateList();
            List<EstimateDetails> outputList = new List<EstimateDetails>();
            // One item per returned name, in the same order, with duplicates kept.
            foreach(string curItem in resultList)
            {
                EstimateDetails temp = new EstimateDetails();
                temp.Name = curItem;
                outputList.Add(temp);
            }

            return outputList;
        }
   

        /// <summary>
        /// Replaces only the reference; Estimates and the current selection stay as they were.
        /// </summary>
        public void SetBOEMaxEstimateManager(IBOEMaxEstimateManager inBOEMaxMgr)
        {
            _iBOEMaxManager = inBOEMaxMgr;
        }

        /// <summary>
        /// Returns the selected estimate's Name, or an empty string when nothing valid is selected.
        /// </summary>
        public string GetSelectedEstimate()
        {
            string retVal = string.Empty;
            if(_curEstimate != null)
                retVal = _curEstimate.Name;

            return retVal;

        }

    }
}
