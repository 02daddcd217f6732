namespace Fennoren.Shopaid.Data4Sql
{
    /// <summary>
    /// An option's value for one store (the Option4Store table).
    /// </summary>
    public class Option4Store
    {
    }

    /// <summary>
    /// One parameter of an option group.
    /// </summary>
    public class OptionParameter
    {
    }
}
