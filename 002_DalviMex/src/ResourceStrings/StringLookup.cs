// Stand-in for the code's hidden-string lookup: it holds no table and every call returns String.Empty (nothing is decoded).
using System;

namespace ResourceStrings
{
    internal static class StringLookup
    {
        public static string GetString(int id) { return String.Empty; }
    }
}
