using EMViewerLib.Domain;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// The selected cost object's metrics, for the project pane's metrics grid.
    /// </summary>
    public class MetricInfoViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// One collection instance for the object's lifetime keeps bound views attached without
        /// raising PropertyChanged.
        /// </summary>
        private readonly ObservableCollection<TPMetricDetails> _data;
        public ObservableCollection<TPMetricDetails> MetricData { get { return _data; } }

        public MetricInfoViewModel()
        {
            _data = new ObservableCollection<TPMetricDetails>();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        public void AddMetricData(List<TPMetricDetails> info)
        {
            // Clearing first makes each call replace the contents; a null list throws only after
            // the old items are removed.
            ClearData();
            foreach (var item in info)
            {
                _data.Add(item);
            }
        }
        public void ClearData()
        {
            _data.Clear();
        }
    }
}
