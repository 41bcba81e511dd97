/*
 * Holds activity detail records in an observable collection, so a bound view sees every change;
 * callers replace the whole list through AddActivityData rather than editing the collection
 * themselves.
 */
using EMViewerLib.Domain;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace EMViewerViewModel.ViewModel
{
    public class ActivityInfoViewModel : INotifyPropertyChanged
    {
        private readonly ObservableCollection<TPActivityDetails> _actInfo;
        public ObservableCollection<TPActivityDetails> ActivityData { get { return _actInfo; } }

        public ActivityInfoViewModel()
        {
            _actInfo = new ObservableCollection<TPActivityDetails>();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Replaces the contents rather than appending: the collection is cleared first, then each
        /// item is added one at a time, so listeners get a reset followed by one add notification
        /// per item.
        /// </summary>
        public void AddActivityData(List<TPActivityDetails> info)
        {
            ClearData();
            foreach (var item in info)
            {
                _actInfo.Add(item);
            }
        }
        public void ClearData()
        {
            _actInfo.Clear();
        }
    }
}
