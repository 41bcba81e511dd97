/*
 * Keeps cost object definitions in an observable collection that is created once in the
 * constructor, so the property always returns the same instance and bound views only need to watch
 * it for added items.
 */
using EMViewerLib.Domain;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace EMViewerViewModel.ViewModel
{
    public class CODefViewModel : INotifyPropertyChanged
    {
        private readonly ObservableCollection<CostObjectDefinition> _coDefInfo;
        public ObservableCollection<CostObjectDefinition> CODefData { get { return _coDefInfo; } }

        public CODefViewModel()
        {
            _coDefInfo = new ObservableCollection<CostObjectDefinition>();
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
        /// Appends each item in order without clearing first, so calling this twice with the same
        /// list leaves every definition in the collection twice.
        /// </summary>
        public void AddCODefDataData(List<CostObjectDefinition> info)
        {
            foreach (var item in info)
            {
                _coDefInfo.Add(item);
            }
        }
    }
}
