namespace ECRIS.Court.Controls
{
    /// <summary>
    /// Members have no explicit values, so their numbers follow declaration order.
    /// </summary>
    public enum ButtonActionType
    {
        Add,
        Edit,
        Delete,
        TipAreste,
        Search,
        Reset,
        Load,
        Citeste,
        Default
    }

    
}
