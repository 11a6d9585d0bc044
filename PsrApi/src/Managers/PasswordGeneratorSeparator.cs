namespace PsrApi.Managers
{
    /// <summary>
    /// Enum to hold the values of the various passphrase separators available
    /// </summary>
    public enum PasswordGeneratorSeparator
    {
        /// <summary>
        /// Numbers are set explicitly; None is zero, so an unset separator means None.
        /// </summary>
        None = 0,
        UpperCaseLetter = 1,
        Space = 2,
        Hyphen = 3,
        Underscore = 4
    }
}
