/*
 * Converts loosely typed values to strings, numbers, dates and booleans, or checks whether they
 * will convert. The methods are independent static helpers with no shared state. The decimal and
 * double converters catch conversion errors and return 0, while the checkers return a bool.
 */
using System;
using System.Linq;
using DataImport;

namespace DataImport.CardBLL
{
    public static class BaseUtil
    {
        public static string VarToStr(object data)
        {
            return data.ToString();
        }
        /// <summary>
        /// Text made only of whitespace counts as not empty, and a null value throws before the
        /// check.
        /// </summary>
        public static Boolean IsEmpty(object data)
        {
            return string.IsNullOrEmpty(data.ToString());
        }
        public static decimal VarToDecimal(object data)
        {
            decimal v;
            v = 0;
            // A null value fails on ToString inside the try, so it also yields 0.
            try
            {

                // A number written in scientific notation such as 1.2E+5 gives 120000, and any
                // value that will not convert gives 0, so a 0 result may mean
                // bad input.
                if (data.ToString().Contains("E+") || data.ToString().Contains("E-")) { v = decimal.Parse(data.ToString(), System.Globalization.NumberStyles.Float); }
                else
                {
                    // Convert.ToDecimal rejects exponents, so lowercase "1.2e+5", which the
                    // case-sensitive check above misses, throws here and yields 0.
                    v = Convert.ToDecimal(data);
                }
            }
            catch
            {

            }
            return v;


        }

        public static double VarToDouble(object data)
        {
            double v = 0;
            try
            {
                if (data.ToString().Contains("E+") || data.ToString().Contains("E-")) { v = double.Parse(data.ToString(), System.Globalization.NumberStyles.Float); }
                else { v = Convert.ToDouble(data); }

            }
            catch
            {

            }


            return v;
        }

        public static DateTime VarToDate(object data)
        {
            return Convert.ToDateTime(data);
        }

        public static Boolean VarToBool(object data)
        {
            return Convert.ToBoolean(data);
        }

        public static decimal VarToPercent(object data, int f)
        {
            f = Convert.ToInt32(data);
            return 0;
        }

        /// <summary>
        /// On failure it returns 0 with a fixed error text in msg, and on success msg is empty, so
        /// callers test msg to tell bad input from a real 0.
        /// </summary>
        public static double VarToDouble(object data, out string msg)
        {
            double v;
            try
            {
                v = Convert.ToDouble(data);
                msg = "";
                return v;
            }
            catch
            {
                msg = "值不是数字类型，请检查数据！";
                return 0;
            }
        }

        /// <summary>
        /// Returns only whether the text parses as an int: "12" gives true, while "12.5",
        /// "3000000000" and null give false.
        /// </summary>
        public static Boolean VarToInt(object data)
        {
            try
            {
                int.Parse(data.ToString());
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Whenever the result is false, retdata is 0.
        /// </summary>
        public static Boolean VarToDouble(object data, out double retdata)
        {
            retdata = 0;
            try
            {
                // Scientific notation is rejected with false and retdata left at 0.
                if (data.ToString().Contains("E+") || data.ToString().Contains("E-")) { retdata = 0; return false; }
                retdata = Convert.ToDouble(data);
                return true;
            }
            catch
            {

                return false;
            }

        }

        public static Boolean VarToDateTime(object data)
        {
            try
            {
                
                Convert.ToDateTime(data);
                return true;
            }
            catch
            {
               
                return false;
            }
        }

    }
}
