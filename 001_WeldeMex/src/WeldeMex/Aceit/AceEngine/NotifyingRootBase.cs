/*
 * Base class for types that carry an unmanaged RawRecordAo pointer and raise PropertyChanged
 * through an overridable helper.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine;

public class NotifyingRootBase : INotifyPropertyChanged
{
  protected unsafe RawRecordAo* m_InternalRef;

  public virtual event PropertyChangedEventHandler PropertyChanged;

  protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
  {
    PropertyChanged?.Invoke(sender, e);
  }
}
