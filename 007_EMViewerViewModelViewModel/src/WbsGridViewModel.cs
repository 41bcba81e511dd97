/*
 * Holds a DataTable for grid binding and raises a WbsGridTable change notification whenever the
 * table is replaced, through either the setter or RefreshWbsGrid.
 */
using MvvmFoundation.Wpf;

using System.Data;

namespace EMViewerViewModel.ViewModel
{
    public class WbsGridViewModel : ObservableObject
    {
        private DataTable _dt;

        public DataTable WbsGridTable
        {
            get
            {
                return this._dt;
            }
            set
            {
                this._dt = value;

                RaisePropertyChanged("WbsGridTable");
            }
        }

        public void RefreshWbsGrid(DataTable dt)
        {
            // Writes the field directly but raises the same notification as the setter, so bound
            // views re-read the table.
            _dt = dt;

            RaisePropertyChanged("WbsGridTable");
        }

        public WbsGridViewModel()
        {
        }
    }
}
