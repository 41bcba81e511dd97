/*
 * Serves as a base for bindable data objects that track an edit state and report validation errors
 * through IDataErrorInfo. A Validation object, either passed in or built around an IModelCenter,
 * holds the errors, and IsValid, Error and the column indexer all read from it. Derived classes
 * call SetEntityState to record changes, and its two-argument overload also raises
 * PropertyChanged.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using ModelCenter;

namespace Melnoro.PlugIn.ComponentModel
{
   public class PlugInDataSource : IDataErrorInfo, INotifyPropertyChanged
   {
      protected internal enum EntityStateType
      {
         Unchanged, Added, Deleted, Modified
      }

      #region Private Fields

      private EntityStateType entityState;
      private Validation validationInstance;

      #endregion Private Fields

      #region Public Events

      public event PropertyChangedEventHandler PropertyChanged;
      #endregion Public Events

      #region Protected Constructors

      protected PlugInDataSource(IModelCenter mc)
      {
         validationInstance = new Validation(mc);
      }

      protected PlugInDataSource()
      {
         // Builds a Validation with no IModelCenter, which can be attached later through the MC
         // setter.
         validationInstance = new Validation(null);
      }

      protected PlugInDataSource(Validation validation)
      {
         // Stores the given instance without a null check, so a null here makes every member that
         // reads ValidationInstance throw.
         validationInstance = validation;
      }

      #endregion Protected Constructors

      #region Public Properties

      [Browsable(false), Bindable(false)]
      public virtual bool IsValid
      {
         get
         {
            // The object counts as valid only while the Validation holds no entries.
            return ValidationInstance.Count == 0;
         }
      }
      #endregion Public Properties

      # region Protected Properties

      protected EntityStateType EntityState
      {
         get { return entityState; }
         private set { entityState = value; }
      }

      protected Validation ValidationInstance
      {
         get { return validationInstance; }
      }

      # endregion

      #region Public Members

      [Bindable(false)]
      [Browsable(false)]
      public bool IsDirty
      {
         get
         {
            // True for Added, Deleted and Modified alike.
            return EntityState != EntityStateType.Unchanged;
         }
      }

      [Bindable(false)]
      [Browsable(false)]
      public bool IsNew
      {
         get
         {
            return EntityState == EntityStateType.Added;
         }
      }

      [Browsable(false), Bindable(false)]
      [XmlIgnore()]
      public IModelCenter MC
      {
         get { return ValidationInstance.MC; }
         set { ValidationInstance.MC = value; }
      }

      [Browsable(false), Bindable(false)]
      public virtual string Error
      {
         // The whole-object error text is whatever the Validation renders as its string.
         get { return ValidationInstance.ToString(); }
      }

      [Browsable(false), Bindable(false)]
      public string this[string columnName]
      {
         get { return ValidationInstance[columnName]; }
      }
      #endregion Public Members

      #region Protected & Public methods

      protected internal void SetEntityState(EntityStateType newEntityState)
      {
         // Unchanged, Added and Deleted always overwrite the current state, while Modified takes
         // effect only from Unchanged. For example, Added followed by Modified stays Added, so
         // IsNew stays true.
         switch (newEntityState)
         {
            case EntityStateType.Unchanged:
            case EntityStateType.Added:
            case EntityStateType.Deleted:
               EntityState = newEntityState;
               break;
            default:
               if (EntityState == EntityStateType.Unchanged)
                  EntityState = newEntityState;
               break;
         }
      }

      protected internal void SetEntityState(EntityStateType newEntityState, string propertyName)
      {
         SetEntityState(newEntityState);

         // Raised after the state update, so handlers already see the new IsDirty value.
         if (PropertyChanged != null)
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));

      }
      #endregion
   }
}
