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
        Default,
        // The actions CommonPage maps to permission letters: C for the searches and Print, A, M,
        // S and T.
        Cauta,
        CautaCaracter,
        CautaDupaDenumire,
        CautaDupaNumar,
        Print,
        Adaugare,
        Modificare,
        Stergere,
        UpdateDataModificare
    }

    
}
