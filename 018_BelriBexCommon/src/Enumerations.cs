/*
 * Exposes one static DateTime that serves as the lowest date for SQL values.
 */
using System;

namespace BelriBex.Common
{
    public class Enumerations
    {
        public Enumerations()
        {
        }

        public static DateTime SQL_MIN_DATE = new DateTime(1800, 1, 1, 1, 0, 0);
    }
}
