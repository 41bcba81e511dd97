/*
 * Wraps a native action record together with its target object, timestamp, description and type,
 * and supplies the string key used to look up delegate actions.
 */
using System;
using WeldeMex.Aceit.AceEngine;
using WeldeMex.Aceit.AcesFile;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class AceAction : ObservableRecord, IDisposable
    {
        private unsafe TActivityDirector.TAction* m_Action = null;

        private IActionable m_Object = null;
        private DateTime m_Timestamp = DateTime.MinValue;
        private string m_Description = null;
        private string m_ActionType = null;

        /// <summary>
        /// The assembly-qualified name includes the assembly, so types with the same name in
        /// different assemblies give different keys.
        /// </summary>
        public static string GetDelegateName(Type type)
        {
            return type.AssemblyQualifiedName;
        }

        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I1)] bool disposing)
        {
            if (disposing)
            {
                ReleaseResources();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
