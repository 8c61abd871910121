using System;
using System.Data;
using System.Data.SqlClient;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// True when the NIP of the ERP's own company (the company's address, adr__Ewid type 8 of
        /// pd__Podmiot) equals the given NIP, or one of a comma-separated list of them. Dashes
        /// and spaces are ignored on both sides, so "725-180-11-26" equals "7251801126". A
        /// company without a NIP matches nothing. PokazBlad shows a failed read through blad;
        /// Trans is the transaction open on the connection, if any.
        /// </summary>
        public static bool SprawdzNip(SqlConnection myConnection, string NIP, bool PokazBlad = true, SqlTransaction Trans = null)
        {
            bool functionReturnValue = false;
            DataTable dt = new DataTable();

            if (sql_Select(myConnection, true, ref dt, "SELECT A.adr_NIP FROM dbo.pd__Podmiot P INNER JOIN dbo.adr__Ewid A ON A.adr_IdObiektu=P.pd_Id AND A.adr_TypAdresu=8", PokazBlad ? "Błąd odczytu numeru NIP firmy" : null, Trans, 1500, null))
            {
                foreach (DataRow r in dt.Rows)
                {
                    string NipFirmy = NipBezZnakow(r["adr_NIP"].ToString());
                    if (NipFirmy.Length == 0)
                        continue;
                    foreach (string n in (NIP ?? "").Split(','))
                    {
                        if (string.Equals(NipBezZnakow(n), NipFirmy, StringComparison.OrdinalIgnoreCase))
                            functionReturnValue = true;
                    }
                }
            }
            dt.Dispose();
            return functionReturnValue;
        }

        private static string NipBezZnakow(string NIP)
        {
            return NIP.Replace("-", "").Replace(" ", "").Trim();
        }
    }
}
