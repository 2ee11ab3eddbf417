namespace GWSDTAService {
    using System;

    /// <summary>
    /// Custom exception class to get appart issues related to a lock operation
    /// </summary>
    public class LockException : Exception {
        /// <summary>
        /// Used to tell lock failures apart from other errors.
        /// </summary>
        public LockException() {
        }

        /// <summary>
        /// Carries a message describing the lock failure.
        /// </summary>
        public LockException(string message)
            : base(message) {
        }

        /// <summary>
        /// Keeps the underlying cause as the inner exception.
        /// </summary>
        public LockException(string message, Exception inner)
            : base(message, inner) {
        }
    }
}
