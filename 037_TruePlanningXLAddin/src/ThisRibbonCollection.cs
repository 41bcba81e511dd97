/*
 * Gives typed access to the add-in's TpXlRibbon by looking it up through the base collection's
 * GetRibbon<T>, built from the RibbonFactory passed to its constructor.
 */
namespace TruePlanningXLAddin
{
    using Microsoft.Office.Tools.Ribbon;
    
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")]
    internal sealed partial class ThisRibbonCollection : Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    {
        
        internal TpXlRibbon TpXlRibbon
        {
            get
            {
                // Looked up on each read of the property rather than held in a field.
                return this.GetRibbon<TpXlRibbon>();
            }
        }
        
        internal ThisRibbonCollection(Microsoft.Office.Tools.Ribbon.RibbonFactory factory) : 
                base(factory)
        {
        }
    }
}
