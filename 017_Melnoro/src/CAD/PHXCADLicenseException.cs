using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Melnoro.CAD
{
    /// <summary>
    /// This is thrown whenever the catia license is gotten but it
    /// cannot be used.
    ///
    /// Example is trying to get a part or assembly document,
    /// which requires a separate catia license.
    /// </summary>
    public class PHXCADLicenseException : Exception, ISerializable
    {
        public PHXCADLicenseException(string msg) : base(msg) {}
        public PHXCADLicenseException(string msg, Exception inner) : base(msg, inner) {}
        /// <summary>
        /// Serialization constructor so the exception can cross serialization boundaries with its
        /// message and inner exception.
        /// </summary>
        protected PHXCADLicenseException(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
}
