using System;
using System.Globalization;
namespace fenrerex
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>
        /// Forms of dt2str: Polish date for messages, SQL literals for SQL text.
        /// </summary>
        public enum Daty2StrEnum
        {
            /// <summary>dd.MM.yyyy, e.g. 05.03.2024</summary>
            Dt2StrPolska,
            /// <summary>dd.MM.yyyy HH:mm:ss, e.g. 05.03.2024 14:07:00</summary>
            DT2StrPolskaCzas,
            /// <summary>a quoted SQL literal 'yyyyMMdd', e.g. '20240305', read the same under any server language</summary>
            Dt2StrSQL,
            /// <summary>the same literal cast to datetime: CAST('20240305' AS datetime)</summary>
            Dt2StrSQLCast
        }

        /// <summary>
        /// Forms of the digit strings that Str2Date reads.
        /// </summary>
        public enum Str2DateEnum
        {
            ddmmyy,
            mmddyy,
            yymmdd,
            yyyymmdd
        }

        public static string dt2str(DateTime Data, Daty2StrEnum Format)
        {
            string functionReturnValue = "";
            switch (Format)
            {
                case Daty2StrEnum.Dt2StrPolska:
                    functionReturnValue = Data.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                    break;
                case Daty2StrEnum.DT2StrPolskaCzas:
                    functionReturnValue = Data.ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);
                    break;
                case Daty2StrEnum.Dt2StrSQL:
                    functionReturnValue = "'" + Data.ToString("yyyyMMdd", CultureInfo.InvariantCulture) + "'";
                    break;
                case Daty2StrEnum.Dt2StrSQLCast:
                    functionReturnValue = "CAST('" + Data.ToString("yyyyMMdd", CultureInfo.InvariantCulture) + "' AS datetime)";
                    break;
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Reads a date written as digits only in the given order. A two-digit year is taken in
        /// 2000-2099 ("240305" as yymmdd is 5 March 2024). A text of the wrong length, with a
        /// non-digit, or naming no real day gives 1900-01-01.
        /// </summary>
        public static DateTime Str2Date(string Data, Str2DateEnum Format)
        {
            DateTime functionReturnValue = new DateTime(1900, 1, 1);
            string s = (Data ?? "").Trim();
            int rok, miesiac, dzien;

            if (s.Length != (Format == Str2DateEnum.yyyymmdd ? 8 : 6))
                return functionReturnValue;
            foreach (char c in s)
            {
                if (c < '0' || c > '9')
                    return functionReturnValue;
            }

            switch (Format)
            {
                case Str2DateEnum.ddmmyy:
                    dzien = int.Parse(s.Substring(0, 2));
                    miesiac = int.Parse(s.Substring(2, 2));
                    rok = 2000 + int.Parse(s.Substring(4, 2));
                    break;
                case Str2DateEnum.mmddyy:
                    miesiac = int.Parse(s.Substring(0, 2));
                    dzien = int.Parse(s.Substring(2, 2));
                    rok = 2000 + int.Parse(s.Substring(4, 2));
                    break;
                case Str2DateEnum.yymmdd:
                    rok = 2000 + int.Parse(s.Substring(0, 2));
                    miesiac = int.Parse(s.Substring(2, 2));
                    dzien = int.Parse(s.Substring(4, 2));
                    break;
                default:
                    rok = int.Parse(s.Substring(0, 4));
                    miesiac = int.Parse(s.Substring(4, 2));
                    dzien = int.Parse(s.Substring(6, 2));
                    break;
            }

            if (rok >= 1 && miesiac >= 1 && miesiac <= 12 && dzien >= 1 && dzien <= DateTime.DaysInMonth(rok, miesiac))
                functionReturnValue = new DateTime(rok, miesiac, dzien);
            return functionReturnValue;
        }
    }
}
