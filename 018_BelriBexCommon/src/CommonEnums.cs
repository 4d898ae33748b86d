namespace BelriBex.Common
{
    /// <summary>
    /// The ways stored values can be encrypted.
    /// </summary>
    public enum EncryptionType
    {
        /// <summary>
        /// Positional values, so reordering changes stored numbers.
        /// </summary>
        ObreNixText,
        ObreNixBinary,
        Rsa,
        Legacy,
        Simple,
        ManagedCode
    }

    /// <summary>
    /// The applications of the product family.
    /// </summary>
    public enum eBelriBexs
    {
        /// <summary>
        /// None is 0, so an unset value reads as None.
        /// </summary>
        None,
        HL7Manager,
        HL7Messenger,
        Dashboard,
        OnlineUpdates,
        Framework
    }
}
