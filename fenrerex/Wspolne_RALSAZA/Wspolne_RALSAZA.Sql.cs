using Microsoft.VisualBasic;
using System;
using System.Data;
using System.Data.SqlClient;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// Opens the connection when it is not open yet.
        /// </summary>
        private static void OtworzPolaczenie(SqlConnection myConnection)
        {
            if (myConnection.State != ConnectionState.Open)
                myConnection.Open();
        }

        /// <summary>
        /// A description without a leading "~" gets one, so SQL errors are shown without the
        /// header. Null stays null and shows nothing.
        /// </summary>
        private static string BladOpisSQL(string BladOpis)
        {
            if (BladOpis != null && BladOpis.Length > 0 && Strings.Left(BladOpis, 1) != "~")
                BladOpis = "~" + BladOpis;
            return BladOpis;
        }

        /// <summary>
        /// Runs the query only when DotychczasowyWynik is True, so chained calls stop doing work
        /// after the first failure. The table is emptied (rows and columns) and filled with the
        /// result. On an exception BladOpis is shown through blad (null shows nothing) and False is
        /// returned; otherwise the incoming result is returned.
        /// </summary>
        public static bool sql_Select(SqlConnection myConnection, bool DotychczasowyWynik, ref DataTable DataTbl, string SqlSelect, string BladOpis = "Błąd odczytu danych z bazy SQL.", SqlTransaction Trans = null, int TimeOutSec = 1500, SqlParameter[] SqlParams = null)
        {
            SqlDataAdapter da = null;

            if (myConnection == null)
                return false;

            if (DotychczasowyWynik)
            {
                try
                {
                    if (DataTbl == null)
                        DataTbl = new DataTable();
                    DataTbl.PrimaryKey = null;
                    DataTbl.Clear();
                    DataTbl.Rows.Clear();
                    DataTbl.Columns.Clear();

                    OtworzPolaczenie(myConnection);
                    da = new SqlDataAdapter(SqlSelect, myConnection);
                    da.SelectCommand.CommandTimeout = TimeOutSec;
                    if (SqlParams != null)
                        da.SelectCommand.Parameters.AddRange(SqlParams);
                    if (Trans != null)
                        da.SelectCommand.Transaction = Trans;
                    da.Fill(DataTbl);
                }
                catch (Exception ex)
                {
                    blad(BladOpisSQL(BladOpis), ex);
                    DotychczasowyWynik = false;
                }

                if (da != null)
                {
                    // The parameters are released, so the caller may pass them again.
                    da.SelectCommand.Parameters.Clear();
                    da.Dispose();
                }
            }

            return DotychczasowyWynik;
        }

        /// <summary>
        /// Reads column NazwaKolumny of the first row into Wartosc. With no row, or a NULL in
        /// that column, Wartosc keeps its value and the result is still True; only a failed
        /// query returns False (after showing BladOpis, when given).
        /// </summary>
        public static bool sql_Select_Value(SqlConnection myConnection, bool DotychczasowyWynik, ref object Wartosc, string SqlSelect, string NazwaKolumny, string BladOpis = "Błąd odczytu danych z bazy SQL.", SqlTransaction Trans = null, int TimeOutSec = 1500)
        {
            DataTable dt = new DataTable();

            DotychczasowyWynik = sql_Select(myConnection, DotychczasowyWynik, ref dt, SqlSelect, BladOpis, Trans, TimeOutSec, null);
            if (DotychczasowyWynik && dt.Rows.Count > 0)
            {
                try
                {
                    object w = dt.Rows[0][NazwaKolumny];
                    if (!Convert.IsDBNull(w))
                        Wartosc = w;
                }
                catch (Exception ex)
                {
                    blad(BladOpisSQL(BladOpis), ex);
                    DotychczasowyWynik = false;
                }
            }
            dt.Dispose();

            return DotychczasowyWynik;
        }

        /// <summary>
        /// Runs one statement (or batch) only when DotychczasowyWynik is True. On an exception
        /// BladOpis is shown through blad (null shows nothing) and False is returned.
        /// </summary>
        public static bool sql_Exec(SqlConnection myConnection, bool DotychczasowyWynik, string SqlExec, string BladOpis = "Błąd wykonania skryptu SQL.", SqlTransaction Trans = null, SqlParameter[] SqlParams = null, int TimeOutSec = 1500)
        {
            return sql_Exec(myConnection, DotychczasowyWynik, new string[] { SqlExec }, BladOpis, Trans, SqlParams, TimeOutSec);
        }

        /// <summary>
        /// Runs the statements in order on the same connection and transaction, and stops at the
        /// first one that fails.
        /// </summary>
        public static bool sql_Exec(SqlConnection myConnection, bool DotychczasowyWynik, string[] SqlExec, string BladOpis = "Błąd wykonania skryptu SQL.", SqlTransaction Trans = null, SqlParameter[] SqlParams = null, int TimeOutSec = 1500)
        {
            if (myConnection == null)
                return false;

            if (DotychczasowyWynik)
            {
                SqlCommand cmd = null;
                try
                {
                    OtworzPolaczenie(myConnection);
                    foreach (string sql in SqlExec)
                    {
                        cmd = new SqlCommand(sql, myConnection);
                        cmd.CommandTimeout = TimeOutSec;
                        if (Trans != null)
                            cmd.Transaction = Trans;
                        if (SqlParams != null)
                            cmd.Parameters.AddRange(SqlParams);
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();
                        cmd.Dispose();
                        cmd = null;
                    }
                }
                catch (Exception ex)
                {
                    blad(BladOpisSQL(BladOpis), ex);
                    DotychczasowyWynik = false;
                }
                if (cmd != null)
                {
                    cmd.Parameters.Clear();
                    cmd.Dispose();
                }
            }

            return DotychczasowyWynik;
        }

        /// <summary>
        /// Quotes a text as an SQL literal, doubling the apostrophes inside: O'Neil gives
        /// 'O''Neil'. Null is taken as an empty text. Unicode adds the N prefix.
        /// </summary>
        public static string str2sqlQuot(string Tekst, bool Unicode = false)
        {
            string functionReturnValue = "'" + (Tekst ?? "").Replace("'", "''") + "'";
            if (Unicode)
                functionReturnValue = "N" + functionReturnValue;
            return functionReturnValue;
        }

        /// <summary>
        /// Reserves Ilosc new ids for an ERP table and returns the first of them. dbo.ins_ident
        /// keeps the last id given per table name (ido_Nazwa, ido_Wartosc); it is raised by Ilosc,
        /// never starting below the highest id already in the table (its first column). With the
        /// last id 119 and Ilosc 3 the result is 120, and 120, 121 and 122 are reserved. Returns -1
        /// after an error (shown through blad).
        /// </summary>
        public static int tbl_insIdent_max_id(SqlConnection myConnection, string NazwaTabeli, int Ilosc, SqlTransaction Trans = null)
        {
            int functionReturnValue = -1;
            SqlCommand cmd = null;
            try
            {
                OtworzPolaczenie(myConnection);

                // The highest id in the table: its first column, ordered downwards.
                int MaxId = 0;
                cmd = new SqlCommand("SELECT TOP 1 * FROM dbo." + NazwaTabeli + " ORDER BY 1 DESC", myConnection, Trans);
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    if (rd.Read() && !rd.IsDBNull(0))
                        MaxId = Convert.ToInt32(rd.GetValue(0));
                }
                cmd.Dispose();

                cmd = new SqlCommand("UPDATE dbo.ins_ident SET ido_Wartosc=(CASE WHEN ido_Wartosc>@MaxId THEN ido_Wartosc ELSE @MaxId END)+@Ilosc WHERE ido_Nazwa=@Nazwa", myConnection, Trans);
                cmd.Parameters.AddWithValue("@MaxId", MaxId);
                cmd.Parameters.AddWithValue("@Ilosc", Ilosc);
                cmd.Parameters.AddWithValue("@Nazwa", NazwaTabeli);
                if (cmd.ExecuteNonQuery() == 0)
                {
                    cmd.CommandText = "INSERT INTO dbo.ins_ident (ido_Nazwa,ido_Wartosc) VALUES (@Nazwa,@MaxId+@Ilosc)";
                    cmd.ExecuteNonQuery();
                }
                cmd.Dispose();

                cmd = new SqlCommand("SELECT ido_Wartosc FROM dbo.ins_ident WHERE ido_Nazwa=@Nazwa", myConnection, Trans);
                cmd.Parameters.AddWithValue("@Nazwa", NazwaTabeli);
                functionReturnValue = Convert.ToInt32(cmd.ExecuteScalar()) - Ilosc + 1;
            }
            catch (Exception ex)
            {
                blad("~Błąd pobrania identyfikatora dla tabeli: " + NazwaTabeli, ex);
                functionReturnValue = -1;
            }
            if (cmd != null)
                cmd.Dispose();
            return functionReturnValue;
        }
    }
}
