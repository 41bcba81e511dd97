/*
 * Base class for types that carry an unmanaged RawRecordAg pointer and raise PropertyChanged
 * through an overridable helper.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine;

public class ResultsBase : INotifyPropertyChanged
{
  protected unsafe RawRecordAg* m_InternalRef;

  public virtual event PropertyChangedEventHandler PropertyChanged;

  protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
  {
    PropertyChanged?.Invoke(sender, e);
  }
}
