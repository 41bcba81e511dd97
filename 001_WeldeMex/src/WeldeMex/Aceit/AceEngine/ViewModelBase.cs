using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>Base of the view models the engine hands to its windows.</summary>
    public class ViewModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
    }
}

namespace WeldeMex.Aceit.AceEngine.Wpf.Converters
{
}
