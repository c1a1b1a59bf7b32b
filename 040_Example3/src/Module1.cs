/*
 * Loads Payment.xml into a typed DataSet through a synchronized XmlDataDocument, sets Paid on each
 * Payment row, and saves the result as Payment_Done.xml.
 */
namespace Example3
{
    using System;
    using System.Xml;

    using Dorbevel.Payments;

    using Microsoft.VisualBasic;

    class Module1
    {
        [STAThread()]
        public static void Main()
        {
            XmlDataDocument dataDoc;

            DorbevelAuthors dataSet = new DorbevelAuthors();
            dataDoc = new XmlDataDocument(dataSet);
            dataDoc.Load("Payment.xml");
            foreach (DorbevelAuthors.PaymentRow row in dataSet.Payment)
            {
                // The data document stays synchronized with the DataSet, so this row edit appears
                // in the saved XML.
                row.Paid = true;
            }
            dataDoc.Save("Payment_Done.xml");
        }
    }
}
