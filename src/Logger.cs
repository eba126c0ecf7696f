/*
 * Console logging helpers that prefix each message with a type name and a colon. The Type
 * overloads use the type's ToString and forward to the string versions.
 */
using System;

using Microsoft.Xna.Framework;

namespace Alien
{
    public static class Logger
    {
        #region Method - Print
        public static void Print(Type type, string msg)
        {
            Print(type.ToString(), msg);
        }
        #endregion

        #region Method - Print
        public static void Print(string type, string msg)
        {
            Console.WriteLine(type + ": " + msg);
        }
        #endregion

        #region Method - PrintBreak
        public static void PrintBreak(Type type, string msg)
        {
            PrintBreak(type.ToString(), msg);
        }
        #endregion

        #region Method - PrintBreak
        /// <summary>
        /// Frames the message with two rule lines above and two below, five console lines in all,
        /// so it stands out.
        /// </summary>
        public static void PrintBreak(string type, string msg)
        {
            Print(type, "=====================");
            Print(type, "=====================");
            Print(type, "=== " + msg + " ===");
            Print(type, "=====================");
            Print(type, "=====================");
        }
        #endregion
    }
}
