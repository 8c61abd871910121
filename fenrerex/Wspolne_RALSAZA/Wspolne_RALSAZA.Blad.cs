using System;
using System.Data.SqlClient;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// Builds the text that blad shows: an optional header, the description, then the
        /// exception's message and the database it happened on, when given.
        /// </summary>
        public static string blad_opis(string opis_par, Exception ex = null, SqlConnection mycon = null, string db = null, bool pokaz_naglowek = true)
        {
            string functionReturnValue = "";
            if (pokaz_naglowek)
                functionReturnValue = "Wystąpił błąd:" + NewLine(2);
            functionReturnValue += opis_par;
            if (ex != null)
                functionReturnValue += NewLine(2) + "Opis błędu: " + ex.Message;
            if (mycon != null)
                functionReturnValue += NewLine(1) + "Serwer: " + mycon.DataSource + ", baza danych: " + (string.IsNullOrEmpty(db) ? mycon.Database : db);
            else if (!string.IsNullOrEmpty(db))
                functionReturnValue += NewLine(1) + "Baza danych: " + db;
            return functionReturnValue;
        }
    }
}
