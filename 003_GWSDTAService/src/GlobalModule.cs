namespace GWSDTAService {
    using GBasic;

    /// <summary>
    /// Simple module that stores global objects such as GB
    /// </summary>
    internal static class GlobalModule {
        /// <summary>
        /// Created once when the type is first used and shared by all callers.
        /// </summary>
        internal static GGBasic GB = new GBGlobal().GB;
    }
}
