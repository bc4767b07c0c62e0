namespace ECRIS.Court.Entities
{
    /// <summary>
    ///     Cerere citatie
    /// </summary>
    public enum BPITipCerere
    {
        /// <summary>
        /// Starts at 1, so default(BPITipCerere) is 0 and matches no member.
        /// </summary>
        Citatie = 1,
        Comunicare = 2,
        Hotarare = 3
    }

    /// <summary>
    ///     Status cerere
    /// </summary>
    public enum BPIStatusCerere
    {
        Failed = -1,
        /// <summary>
        /// Being 0, Success is also the default value.
        /// </summary>
        Success = 0,
        /// <summary>
        /// A request the registry accepted, stored while its publication is awaited.
        /// </summary>
        Draft = 1
    }
}
