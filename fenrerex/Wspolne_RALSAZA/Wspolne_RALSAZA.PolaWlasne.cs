using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// Kinds of custom fields. The standard ones are the eight named fields of customers
        /// (kh__Kontrahent.kh_Pole1..8, names in kh_parametrG.khp_Nazwa1..8) and of products
        /// (tw__Towar.tw_Pole1..8, names in tw_Parametr.twp_Nazwa1..8). The others are extended
        /// fields (pw_Pole, values in pw_Dane), the value being their pwp_Typ.
        /// </summary>
        public enum PolaWlasneTypEnum
        {
            Data = 1,
            Tekst = 3,
            Kwota = 4,
            /// <summary>A choice from an SQL list; the value kept is an id.</summary>
            SQL = 6,
            /// <summary>Standard product fields (the program's lists mark them with TypPola 100).</summary>
            StandardoweTowary = 100,
            StandardoweKontrahenci = 101
        }

        /// <summary>
        /// A custom field as the program lists it: its id, the name shown, the column that holds
        /// its value (PoleSQL) and its kind (TypPola). The program passes the query of an SQL
        /// list and the visibility too (SqlSlownik, Widoczne); nothing reads them back, so they
        /// are not kept.
        /// </summary>
        public class PolaWlasne
        {
            public int IDPola;
            public string NazwaPola;
            public string PoleSQL;
            public int TypPola;

            public PolaWlasne(int IDPola, string NazwaPola, string PoleSQL, int TypPola, string SqlSlownik, bool Widoczne)
            {
                this.IDPola = IDPola;
                this.NazwaPola = NazwaPola;
                this.PoleSQL = PoleSQL;
                this.TypPola = TypPola;
            }
        }

        /// <summary>
        /// The table and name columns of the standard fields of a kind.
        /// </summary>
        private static void PolaStandardowe(PolaWlasneTypEnum Typ, out string Tabela, out string Kolumna)
        {
            if (Typ == PolaWlasneTypEnum.StandardoweKontrahenci)
            {
                Tabela = "kh_parametrG";
                Kolumna = "khp_Nazwa";
            }
            else
            {
                Tabela = "tw_Parametr";
                Kolumna = "twp_Nazwa";
            }
        }

        /// <summary>
        /// The number (1..8) of the standard field named Nazwa (trimmed, any case), 0 when there
        /// is none, -1 after an error.
        /// </summary>
        private static int NumerPolaStandardowego(SqlConnection myConnection, PolaWlasneTypEnum Typ, string Nazwa, SqlTransaction Trans, out int PierwszeWolne)
        {
            string Tabela, Kolumna;
            DataTable dt = new DataTable();
            PierwszeWolne = 0;
            PolaStandardowe(Typ, out Tabela, out Kolumna);
            if (!sql_Select(myConnection, true, ref dt, "SELECT * FROM dbo." + Tabela, "Błąd odczytu nazw pól własnych", Trans, 1500, null))
                return -1;
            if (dt.Rows.Count == 0)
                return 0;
            for (int i = 1; i <= 8; i++)
            {
                string n = dt.Rows[0][Kolumna + i.ToString()].ToString().Trim();
                if (string.Equals(n, (Nazwa ?? "").Trim(), StringComparison.OrdinalIgnoreCase))
                    return i;
                if (n.Length == 0 && PierwszeWolne == 0)
                    PierwszeWolne = i;
            }
            return 0;
        }

        /// <summary>
        /// Adds "@name0, @name1, ..." for the object types to the command and returns the list.
        /// </summary>
        private static string ListaTypowObiektow(SqlCommand cmd, int[] TypyObiektow)
        {
            string lista = "";
            for (int i = 0; i < TypyObiektow.Length; i++)
            {
                cmd.Parameters.AddWithValue("@TypObiektu" + i.ToString(), TypyObiektow[i]);
                lista += (i > 0 ? "," : "") + "@TypObiektu" + i.ToString();
            }
            return lista;
        }

        /// <summary>
        /// True when a custom field of this kind and name exists: a standard field with that
        /// name, or an extended field (pw_Pole) with that name for one of the object types
        /// (-12 customers, -14 products, -150 warehouses, -26/-37 corrections; an empty list
        /// means any). A failed read is shown through blad and gives False.
        /// </summary>
        public static bool CzyIstniejePoleWlase(SqlConnection myConnection, PolaWlasneTypEnum Typ, string Nazwa, int[] TypyObiektow, SqlTransaction Trans = null)
        {
            bool functionReturnValue = false;
            if (Typ == PolaWlasneTypEnum.StandardoweKontrahenci || Typ == PolaWlasneTypEnum.StandardoweTowary)
            {
                int wolne;
                functionReturnValue = NumerPolaStandardowego(myConnection, Typ, Nazwa, Trans, out wolne) > 0;
            }
            else
            {
                SqlCommand cmd = null;
                try
                {
                    OtworzPolaczenie(myConnection);
                    cmd = new SqlCommand("", myConnection, Trans);
                    cmd.Parameters.AddWithValue("@Nazwa", (Nazwa ?? "").Trim());
                    cmd.Parameters.AddWithValue("@Typ", (int)Typ);
                    string sql = "SELECT COUNT(*) FROM dbo.pw_Pole WHERE pwp_Nazwa=@Nazwa AND pwp_Typ=@Typ";
                    if (TypyObiektow != null && TypyObiektow.Length > 0)
                        sql += " AND pwp_TypObiektu IN (" + ListaTypowObiektow(cmd, TypyObiektow) + ")";
                    cmd.CommandText = sql;
                    functionReturnValue = Convert.ToInt32(cmd.ExecuteScalar()) > 0;
                }
                catch (Exception ex)
                {
                    blad("~Błąd sprawdzania pola własnego: " + Nazwa, ex);
                }
                if (cmd != null)
                    cmd.Dispose();
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Creates a custom field and returns its id, -2 when it exists already, -1 after an
        /// error (shown through blad).
        /// A standard field takes the first of the eight with no name; its number 1..8 is
        /// returned. An extended field gets one pw_Pole row per object type, all keeping their
        /// value in the same free pw_Dane column of the kind (pwd_TekstNN, pwd_KwotaNN,
        /// pwd_DataNN, pwd_LiczbaNN for an SQL list); the id of the first row is returned.
        /// Grupa is the group the field is shown in, Dlugosc its length (text) or decimal places
        /// (amount), 0 for the default, SqlSlownik the query of an SQL list. Wymagane, Widoczne,
        /// Edytowalne and Pozycja are the field's settings in the ERP window; the stand-in
        /// database keeps no columns for them.
        /// </summary>
        public static int ZalozPoleWlasne(SqlConnection myConnection, PolaWlasneTypEnum Typ, string Nazwa, string Grupa, int[] TypyObiektow, bool Wymagane, bool Widoczne, bool Edytowalne, int Dlugosc, int Pozycja, string SqlSlownik, SqlTransaction Trans = null)
        {
            int functionReturnValue = -1;
            Nazwa = (Nazwa ?? "").Trim();

            if (Typ == PolaWlasneTypEnum.StandardoweKontrahenci || Typ == PolaWlasneTypEnum.StandardoweTowary)
            {
                int wolne;
                int nr = NumerPolaStandardowego(myConnection, Typ, Nazwa, Trans, out wolne);
                if (nr > 0)
                    return -2;
                if (nr < 0)
                    return -1;
                if (wolne == 0)
                {
                    blad("Brak wolnego pola własnego dla pola: " + Nazwa);
                    return -1;
                }
                string Tabela, Kolumna;
                PolaStandardowe(Typ, out Tabela, out Kolumna);
                if (sql_Exec(myConnection, true, "UPDATE dbo." + Tabela + " SET " + Kolumna + wolne.ToString() + "=@Nazwa", "Błąd zakładania pola własnego: " + Nazwa, Trans, new SqlParameter[] { new SqlParameter("@Nazwa", Nazwa) }, 1500))
                    functionReturnValue = wolne;
                return functionReturnValue;
            }

            if (TypyObiektow == null || TypyObiektow.Length == 0)
                return -1;
            if (CzyIstniejePoleWlase(myConnection, Typ, Nazwa, TypyObiektow, Trans))
                return -2;

            string Przedrostek;
            switch (Typ)
            {
                case PolaWlasneTypEnum.Tekst: Przedrostek = "pwd_Tekst"; break;
                case PolaWlasneTypEnum.Kwota: Przedrostek = "pwd_Kwota"; break;
                case PolaWlasneTypEnum.Data: Przedrostek = "pwd_Data"; break;
                default: Przedrostek = "pwd_Liczba"; break;
            }

            SqlCommand cmd = null;
            try
            {
                OtworzPolaczenie(myConnection);

                // The value columns of this kind, and those already taken by fields of these
                // object types.
                List<string> Kolumny = new List<string>();
                cmd = new SqlCommand("SELECT * FROM dbo.pw_Dane WHERE 1=0", myConnection, Trans);
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    for (int i = 0; i < rd.FieldCount; i++)
                    {
                        if (rd.GetName(i).StartsWith(Przedrostek, StringComparison.OrdinalIgnoreCase))
                            Kolumny.Add(rd.GetName(i));
                    }
                }
                cmd.Dispose();
                cmd = new SqlCommand("", myConnection, Trans);
                cmd.CommandText = "SELECT pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu IN (" + ListaTypowObiektow(cmd, TypyObiektow) + ")";
                List<string> Zajete = new List<string>();
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                        Zajete.Add(rd.GetValue(0).ToString().Trim().ToUpper());
                }
                cmd.Dispose();
                cmd = null;
                string Pole = Kolumny.Find(k => !Zajete.Contains(k.ToUpper()));
                if (Pole == null)
                {
                    blad("Brak wolnego pola własnego dla pola: " + Nazwa);
                    return -1;
                }

                int Id = tbl_insIdent_max_id(myConnection, "pw_Pole", TypyObiektow.Length, Trans);
                if (Id <= 0)
                    return -1;
                for (int i = 0; i < TypyObiektow.Length; i++)
                {
                    SqlParameter[] par = new SqlParameter[] {
                        new SqlParameter("@Id", Id + i),
                        new SqlParameter("@TypObiektu", TypyObiektow[i]),
                        new SqlParameter("@Typ", (int)Typ),
                        new SqlParameter("@Nazwa", Nazwa),
                        new SqlParameter("@Pole", Pole),
                        new SqlParameter("@Grupa", Grupa ?? ""),
                        new SqlParameter("@Dlugosc", Dlugosc),
                        new SqlParameter("@Sql", string.IsNullOrEmpty(SqlSlownik) ? (object)DBNull.Value : SqlSlownik) };
                    if (!sql_Exec(myConnection, true, "INSERT INTO dbo.pw_Pole (pwp_Id,pwp_TypObiektu,pwp_Typ,pwp_Nazwa,pwp_Pole,pwp_Grupa,pwp_Dlugosc,pwp_Sql) VALUES (@Id,@TypObiektu,@Typ,@Nazwa,@Pole,@Grupa,@Dlugosc,@Sql)", "Błąd zakładania pola własnego: " + Nazwa, Trans, par, 1500))
                        return -1;
                }
                functionReturnValue = Id;
            }
            catch (Exception ex)
            {
                blad("~Błąd zakładania pola własnego: " + Nazwa, ex);
                functionReturnValue = -1;
            }
            if (cmd != null)
                cmd.Dispose();
            return functionReturnValue;
        }
    }
}
