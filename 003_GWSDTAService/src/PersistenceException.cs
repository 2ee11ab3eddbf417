/*
 * Marks failures during persistence; besides the standard constructors, one builds its message
 * from a GError as stacked lines: a fixed heading, then the error's message text and System text.
 */
namespace GWSDTAService {
    using GBasic;
    using System;
    using System.Text;

    /// <summary>
    /// Custom exception class to get appart exception ocurring during persistence
    /// </summary>
    public class PersistenceException : Exception {
        public PersistenceException() {
        }

        public PersistenceException(string message)
            : base(message) {
        }

        public PersistenceException(string message, Exception inner)
            : base(message, inner) {
        }

        public PersistenceException(GError err)
            : base(GetErrorMessage(err)) {
        }

        private static string GetErrorMessage(GError err) {
            var sb = new StringBuilder();
            sb.AppendLine("Persistence failed");
            // Each part is added only when non-empty, so a null err yields just the heading line.
            if (err?.message != null && !string.IsNullOrEmpty(err.message.Message))
                sb.AppendLine(err.message.Message);
            if (err != null && !string.IsNullOrEmpty(err.System))
                sb.AppendLine(err.System);

            return sb.ToString();
        }
    }
}
