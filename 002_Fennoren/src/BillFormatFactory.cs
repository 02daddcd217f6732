using System;
using Fennoren.Shopaid.Interfaces;

namespace Fennoren
{
    /// <summary>
    /// Gives the bill format class that a name names, such as Privovia for "Privovia".
    /// </summary>
    public class BillFormatFactory
    {
        public static IBillPrint PlugFormat(string formatName)
        {
            return (IBillPrint)Activator.CreateInstance(Type.GetType("Fennoren.Bill.Transaction." + formatName, true));
        }
    }
}
