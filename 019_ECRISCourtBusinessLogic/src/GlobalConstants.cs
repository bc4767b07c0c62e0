namespace ECRIS.Court.BusinessLogic
{
    public enum DocumentFilterType : short
    {
        Incoming,
        Outgoing,
        Both
    }

    public enum FilterType : short
    {
        /// <summary>
        /// Numbering starts at 1, and Incheiere is 2.
        /// </summary>
        Executari = 1,
        Incheiere,
        ExecutionRelated = Executari
    }

    /// <summary>
    /// RetVal codes of PermissionController.CheckPermission; the pages show a message per code
    /// (100, 103, 105, 200 "custom, no access") and grant access only for RetVal above 0 together
    /// with UserIsAuthorised.
    /// </summary>
    public enum PermissionErrors
    {
        UserHasAccess = 1,
        UserHasNoAccess = 100,
        UnknownInterface = 103,
        DBError = 105
    }

    public enum TipEntitateJudiciara
    {
        /// <summary>
        /// The values are explicit, starting at 1, and must match the stored type ids.
        /// </summary>
        Parchet = 1,
        Instanta = 2,
        Minister = 3,
        Penitenciar = 4,
        Poliþie = 5,
        OrganDeCercetareSiControl = 6,
        OrganExecutoriu = 7,
        ProbationOffice = 8
    }
}
