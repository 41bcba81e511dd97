/*
 * Base class for types that carry an unmanaged RawRecordAp pointer and raise PropertyChanged
 * through an overridable helper.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine;

public class NotifyingItemBase : INotifyPropertyChanged
{
  protected unsafe RawRecordAp* m_InternalRef;

  public virtual event PropertyChangedEventHandler PropertyChanged;

  protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
  {
    PropertyChanged?.Invoke(sender, e);
  }
}
