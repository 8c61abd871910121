using System;
using System.Data.SqlClient;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// The program's connection to the ERP database and the logged-in operator. The
        /// database-choice dialog fills the connection fields (server, database, login or Windows
        /// authentication), the SQL set-up opens SqlConn, the login fills the GTUser fields.
        /// </summary>
        public struct StructBazaSQL_NonCOM
        {
            public string SqlBaza;
            public string SqlLogin;
            public string SqlHaslo;
            public string ConnectionString;
            public string SqlSrv;
            /// <summary>Windows authentication ("Trusted_Connection=Yes") instead of an SQL login.</summary>
            public bool WinAuth;
            public SqlConnection SqlConn;
            public int GTUserId;
            public string GTUserNazwiskoImie;
            public string GTUserHaslo;
            public int GTMagazynId;
            /// <summary>Version of the ERP database, e.g. 5900.</summary>
            public int GTWersja;
            /// <summary>True when the ERP is the Navireo edition.</summary>
            public bool Navireo;
        }

        /// <summary>
        /// Applications that open a session (pd_Sesja) in the ERP database.
        /// </summary>
        public enum pdSesjaApplicationId
        {
            Subiekt = 1
        }
    }
}
