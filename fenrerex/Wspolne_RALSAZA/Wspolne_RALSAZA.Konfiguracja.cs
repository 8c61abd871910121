using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// One configuration record of a program, kept in the program's own table
        /// dbo.ralsaza_konfiguracja, keyed by program number (konf_prgId) and record number
        /// (konf_KonfId, 1 to 3). Each value has its column: VInt2 is konf_int2, VBool1 konf_bool1,
        /// VMoney1 konf_money1, VStr1 konf_str1, VStrL8 konf_strL8. The table is created when it is
        /// missing. A record not yet in the table starts with -1 in every number (the callers' "not set"),
        /// False and empty texts.
        /// </summary>
        public class Konfiguracja_RALSAZA
        {
            private const string NazwaTabeli = "ralsaza_konfiguracja";

            private SqlConnection SqlConn;
            private int KonfId;
            private int ProgramNumer;

            public int VInt1, VInt2, VInt3, VInt4, VInt5, VInt6, VInt7, VInt8, VInt9, VInt10;
            public bool VBool1, VBool2, VBool3, VBool4, VBool5, VBool6, VBool7, VBool8, VBool9;
            public decimal VMoney1, VMoney2, VMoney3, VMoney4, VMoney5;
            public string VStr1 = "", VStr2 = "", VStr3 = "", VStr4 = "", VStr5 = "", VStr6 = "", VStr7 = "";
            /// <summary>Long texts (lists of NIP numbers).</summary>
            public string VStrL8 = "", VStrL9 = "";

            private bool _ConfigurationExists = false;
            private bool _DefaultData = false;

            /// <summary>
            /// True when the record was found in the table when it was read, or has been written
            /// since.
            /// </summary>
            public bool ConfigurationExists
            {
                get { return _ConfigurationExists; }
            }

            /// <summary>
            /// True when the record was not in the table, so the values are the starting ones
            /// and not yet saved. WriteConfig clears it.
            /// </summary>
            public bool DefaultData
            {
                get { return _DefaultData; }
            }

            public Konfiguracja_RALSAZA(SqlConnection SqlConn, int KonfId, int ProgramNumer)
            {
                this.SqlConn = SqlConn;
                this.KonfId = KonfId;
                this.ProgramNumer = ProgramNumer;

                if (UtworzTabele() == false)
                    return;

                DataTable dt = new DataTable();
                SqlParameter[] par = new SqlParameter[] { new SqlParameter("@prgId", ProgramNumer), new SqlParameter("@KonfId", KonfId) };
                if (sql_Select(SqlConn, true, ref dt, "SELECT * FROM dbo." + NazwaTabeli + " WHERE konf_prgId=@prgId AND konf_KonfId=@KonfId", "Błąd odczytu konfiguracji programu", null, 1500, par))
                {
                    if (dt.Rows.Count > 0)
                    {
                        DataRow r = dt.Rows[0];
                        VInt1 = Int(r, "konf_int1"); VInt2 = Int(r, "konf_int2"); VInt3 = Int(r, "konf_int3"); VInt4 = Int(r, "konf_int4"); VInt5 = Int(r, "konf_int5");
                        VInt6 = Int(r, "konf_int6"); VInt7 = Int(r, "konf_int7"); VInt8 = Int(r, "konf_int8"); VInt9 = Int(r, "konf_int9"); VInt10 = Int(r, "konf_int10");
                        VBool1 = Bool(r, "konf_bool1"); VBool2 = Bool(r, "konf_bool2"); VBool3 = Bool(r, "konf_bool3"); VBool4 = Bool(r, "konf_bool4"); VBool5 = Bool(r, "konf_bool5");
                        VBool6 = Bool(r, "konf_bool6"); VBool7 = Bool(r, "konf_bool7"); VBool8 = Bool(r, "konf_bool8"); VBool9 = Bool(r, "konf_bool9");
                        VMoney1 = Money(r, "konf_money1"); VMoney2 = Money(r, "konf_money2"); VMoney3 = Money(r, "konf_money3"); VMoney4 = Money(r, "konf_money4"); VMoney5 = Money(r, "konf_money5");
                        VStr1 = Str(r, "konf_str1"); VStr2 = Str(r, "konf_str2"); VStr3 = Str(r, "konf_str3"); VStr4 = Str(r, "konf_str4"); VStr5 = Str(r, "konf_str5");
                        VStr6 = Str(r, "konf_str6"); VStr7 = Str(r, "konf_str7");
                        VStrL8 = Str(r, "konf_strL8"); VStrL9 = Str(r, "konf_strL9");
                        _ConfigurationExists = true;
                    }
                    else
                    {
                        VInt1 = VInt2 = VInt3 = VInt4 = VInt5 = VInt6 = VInt7 = VInt8 = VInt9 = VInt10 = -1;
                        VMoney1 = VMoney2 = VMoney3 = VMoney4 = VMoney5 = -1m;
                        _DefaultData = true;
                    }
                }
            }

            private static int Int(DataRow r, string kolumna)
            {
                return Convert.IsDBNull(r[kolumna]) ? 0 : Convert.ToInt32(r[kolumna]);
            }

            private static bool Bool(DataRow r, string kolumna)
            {
                return Convert.IsDBNull(r[kolumna]) ? false : Convert.ToBoolean(r[kolumna]);
            }

            private static decimal Money(DataRow r, string kolumna)
            {
                return Convert.IsDBNull(r[kolumna]) ? 0m : Convert.ToDecimal(r[kolumna]);
            }

            private static string Str(DataRow r, string kolumna)
            {
                return Convert.IsDBNull(r[kolumna]) ? "" : r[kolumna].ToString();
            }

            /// <summary>
            /// Creates dbo.ralsaza_konfiguracja when it does not exist.
            /// </summary>
            private bool UtworzTabele()
            {
                string komenda = "If Not exists (Select * from sysobjects where id = object_id('[dbo].[" + NazwaTabeli + "]') and xtype = 'U') " + NewLine();
                komenda += "BEGIN " + NewLine();
                komenda += "\tCREATE TABLE [dbo].[" + NazwaTabeli + "] ([konf_prgId] [int] NOT NULL, [konf_KonfId] [int] NOT NULL";
                for (int i = 1; i <= 10; i++)
                    komenda += ", [konf_int" + i.ToString() + "] [int] NULL";
                for (int i = 1; i <= 9; i++)
                    komenda += ", [konf_bool" + i.ToString() + "] [bit] NULL";
                for (int i = 1; i <= 5; i++)
                    komenda += ", [konf_money" + i.ToString() + "] [money] NULL";
                for (int i = 1; i <= 7; i++)
                    komenda += ", [konf_str" + i.ToString() + "] [varchar] (255) COLLATE Polish_CI_AS NULL";
                komenda += ", [konf_strL8] [varchar] (8000) COLLATE Polish_CI_AS NULL, [konf_strL9] [varchar] (8000) COLLATE Polish_CI_AS NULL";
                komenda += ", CONSTRAINT [PK_" + NazwaTabeli + "] PRIMARY KEY ([konf_prgId], [konf_KonfId])) ON [PRIMARY] " + NewLine();
                komenda += "END" + NewLine();
                return sql_Exec(SqlConn, true, komenda, "Błąd tworzenia/sprawdzania tabeli konfiguracji programu");
            }

            /// <summary>
            /// Saves all values of the record: updates it, or adds it when it is not in the table.
            /// Without a connection the one given to the constructor is used; Trans is the
            /// transaction open on it, if any. Returns False after an error (shown through blad).
            /// </summary>
            public bool WriteConfig(SqlConnection SqlConn = null, SqlTransaction Trans = null)
            {
                bool functionReturnValue = false;
                SqlCommand cmd = null;
                if (SqlConn == null)
                    SqlConn = this.SqlConn;
                try
                {
                    OtworzPolaczenie(SqlConn);
                    string kolumny = "", wartosci = "", ustaw = "";
                    cmd = new SqlCommand("", SqlConn, Trans);
                    cmd.Parameters.AddWithValue("@prgId", ProgramNumer);
                    cmd.Parameters.AddWithValue("@KonfId", KonfId);
                    object[] v = new object[] { VInt1, VInt2, VInt3, VInt4, VInt5, VInt6, VInt7, VInt8, VInt9, VInt10 };
                    for (int i = 0; i < v.Length; i++)
                        Dodaj(cmd, "konf_int" + (i + 1).ToString(), SqlDbType.Int, v[i], ref kolumny, ref wartosci, ref ustaw);
                    v = new object[] { VBool1, VBool2, VBool3, VBool4, VBool5, VBool6, VBool7, VBool8, VBool9 };
                    for (int i = 0; i < v.Length; i++)
                        Dodaj(cmd, "konf_bool" + (i + 1).ToString(), SqlDbType.Bit, v[i], ref kolumny, ref wartosci, ref ustaw);
                    v = new object[] { VMoney1, VMoney2, VMoney3, VMoney4, VMoney5 };
                    for (int i = 0; i < v.Length; i++)
                        Dodaj(cmd, "konf_money" + (i + 1).ToString(), SqlDbType.Money, v[i], ref kolumny, ref wartosci, ref ustaw);
                    v = new object[] { VStr1, VStr2, VStr3, VStr4, VStr5, VStr6, VStr7 };
                    for (int i = 0; i < v.Length; i++)
                        Dodaj(cmd, "konf_str" + (i + 1).ToString(), SqlDbType.NVarChar, v[i] ?? "", ref kolumny, ref wartosci, ref ustaw);
                    Dodaj(cmd, "konf_strL8", SqlDbType.NVarChar, VStrL8 ?? "", ref kolumny, ref wartosci, ref ustaw);
                    Dodaj(cmd, "konf_strL9", SqlDbType.NVarChar, VStrL9 ?? "", ref kolumny, ref wartosci, ref ustaw);

                    cmd.CommandText = "UPDATE dbo." + NazwaTabeli + " SET " + ustaw + " WHERE konf_prgId=@prgId AND konf_KonfId=@KonfId";
                    if (cmd.ExecuteNonQuery() == 0)
                    {
                        cmd.CommandText = "INSERT INTO dbo." + NazwaTabeli + " (konf_prgId,konf_KonfId" + kolumny + ") VALUES (@prgId,@KonfId" + wartosci + ")";
                        cmd.ExecuteNonQuery();
                    }
                    _ConfigurationExists = true;
                    _DefaultData = false;
                    functionReturnValue = true;
                }
                catch (Exception ex)
                {
                    blad("~Błąd zapisu konfiguracji programu", ex);
                }
                if (cmd != null)
                    cmd.Dispose();
                return functionReturnValue;
            }

            private static void Dodaj(SqlCommand cmd, string kolumna, SqlDbType typ, object wartosc, ref string kolumny, ref string wartosci, ref string ustaw)
            {
                SqlParameter p = cmd.Parameters.Add("@" + kolumna, typ);
                p.Value = wartosc;
                kolumny += "," + kolumna;
                wartosci += ",@" + kolumna;
                ustaw += (ustaw.Length > 0 ? "," : "") + kolumna + "=@" + kolumna;
            }

            /// <summary>
            /// The start-up check of the demo (unlicensed) mode: a demo is marked in the main
            /// window (lb_werDemo), for as long as it runs. The check never lifts the demo: Demo,
            /// WersjaUprawenien and DemoData (documents issued after it switch the program into
            /// demo mode) are left as the licence check set them. False would end the program.
            /// </summary>
            public static bool SprawdzWersjaDemoCzasowa(int ProgramNumer, bool Demo, bool WersjaDoPisania, int WersjaUprawenien, SqlConnection SqlConn, string Reg_Proj, DateTime DemoData, int Licencja_Numer, Label lb_werDemo, string okNip)
            {
                if (Demo && lb_werDemo != null)
                    lb_werDemo.Visible = true;
                return true;
            }
        }
    }
}
