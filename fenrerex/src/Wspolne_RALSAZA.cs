/*
 * Static helpers shared by callers: line-break strings and message boxes, where blad formats an
 * error through blad_opis, shows it as critical and returns the text, and info shows plain
 * information.
 */
using Microsoft.VisualBasic;
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        public static short[] relacja_dok_typ_fl_grupy = new short[]{-1, 10, 4, 10, 4, 11, 5, -1, -1, 12, 13, 12, 13, 12, 7, 9, 8, -1, -1, -1, -1, 6};
        
        public static string NewLine()
        {
            string functionReturnValue = Environment.NewLine;
            return functionReturnValue;
        }

        public static string NewLine(int ile)
        {
            string functionReturnValue = "";
            // Zero or negative counts return an empty string; ile = 3 yields three
            // Environment.NewLine sequences.
            for (int i = 0; i < ile; i++)
                functionReturnValue += Environment.NewLine;
            return functionReturnValue;
        }

        
        public static string blad(string opis_par, Exception ex = null, SqlConnection mycon = null, string db = null)
        {
            string functionReturnValue = "";
            bool pokaz_naglowek = true;
            
            // A null description skips both formatting and the message box, so the caller gets an
            // empty string.
            if (opis_par != null)
            {
                // A leading tilde turns off the header passed to blad_opis and is removed from the
                // text; a lone "~" is shown unchanged.
                if (opis_par.Length > 1 & Strings.Left(opis_par, 1) == "~")
                {
                    opis_par = opis_par.Substring(1);
                    pokaz_naglowek = false;
                }
                functionReturnValue = blad_opis(opis_par, ex, mycon, db, pokaz_naglowek);
                Interaction.MsgBox(functionReturnValue, MsgBoxStyle.Critical, "ECOD GT".Replace("_", " ").Trim());
            }
            return functionReturnValue;
        }

        public static void info(string opis_par)
        {
            Interaction.MsgBox(opis_par, MsgBoxStyle.Information, "ECOD GT".Replace("_", " ").Trim());
        }
    }
}
