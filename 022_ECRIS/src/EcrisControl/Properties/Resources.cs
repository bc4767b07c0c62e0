namespace EcrisControl.Properties
{
    /// <summary>
    /// Messages of the controls. They are placed inside single-quoted script arguments, so they
    /// hold no apostrophe.
    /// </summary>
    internal class Resources
    {
        internal static string Valid_values_are_numbers_from_0_to_32767
        {
            get { return "Valorile permise sunt numere de la 0 la 32767."; }
        }

        internal static string Please_specify_a_valid_value_money
        {
            get { return "Specificaţi o sumă validă."; }
        }
    }
}
