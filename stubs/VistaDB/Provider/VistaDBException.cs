// Stand-in for the embedded database engine's exception (VistaDBException): an engine error with
// its error number; SQLite's errors reach the callers as this type and are logged through
// VistaDB.Diagnostic.Logging.
using System;

namespace VistaDB.Diagnostic
{
    public partial class VistaDBException : Exception
    {
        public VistaDBException(int errorId, string message, Exception innerException = null)
            : base(message, innerException)
        {
            ErrorId = errorId;
        }

        public int ErrorId { get; private set; }

        // True when this error or one it wraps carries the given error number.
        public bool Contains(int errorId)
        {
            for (Exception e = this; e != null; e = e.InnerException)
            {
                var v = e as VistaDBException;
                if (v != null && v.ErrorId == errorId)
                    return true;
            }
            return false;
        }

        // Wraps an error of the SQLite layer (or passes an engine error on) and logs it.
        internal static VistaDBException From(Exception ex, string text)
        {
            var v = ex as VistaDBException ?? new VistaDBException(0, ex.Message, ex);
            Logging.Error(Logging.LogCategoryEngine, ex, text);
            return v;
        }
    }
}
