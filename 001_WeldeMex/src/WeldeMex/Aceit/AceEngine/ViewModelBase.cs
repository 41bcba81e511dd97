using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>Base of the view models the engine hands to its windows.</summary>
    public class ViewModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string PropertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(PropertyName));
        }
    }
}

namespace WeldeMex.Aceit.AceEngine.Wpf.Converters
{
}
