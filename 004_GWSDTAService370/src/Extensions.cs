namespace GWSDTAService370
{
    internal static class Extensions
    {
        /// <summary>
        /// Null-safe way to get a string's value. It returns the original value when it has data. When the original value is null or empty,  it returns the zero value (empty string).
        /// It is a shortcut for "value ?? string.Empty".
        /// This might be helpful when working with 3rd party libraries that might return null where you might expect a string.
        /// </summary>
        /// <param name="value">Source string value.</param>
        /// <example>var result = stringA.OrEmptyIfNull();</example>
        public static string OrEmptyIfNull(this string value)
        {
            // Only null is replaced; an empty string is returned as it is.
            return value ?? string.Empty;
        }

        /// <summary>
        /// Returns null if an array is null or empty. Otherwise it returns the original array.
        /// </summary>
        /// <typeparam name="T">Type of item.</typeparam>
        /// <param name="source">The source array.</param>
        public static T[] OrNullIfEmpty<T>(this T[] source)
        {
            // Callers can then test a single null instead of checking both null and length zero.
            return source == null || source.Length == 0 ? null : source;
        }
    }
}
