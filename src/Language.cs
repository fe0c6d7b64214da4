/*
 * Holds display texts and message templates, and fills a template's one-based {1}, {2}, ...
 * placeholders with values.
 */
namespace Game
{
    public class Language
    {
        public static string RendaLio = "RendaLio",
            PuzzleSolved = "Puzzle solved",
            NoMoreHints = "No more hints",
            Row = "Row",
            Asc = "Incline",
            Des = "Decline";

        public static string NakedSingle = "Naked single digit {1} in {2}",
            HiddenSingle = "Hidden single digit {1} in {2}",
            NakedPair = "Naked pair digits {1},{2} in {3}",
            RangeReduction = "Range elimination for digit {1} in {2}",
            Triangulation = "Triangulation elimination for digit {1} in {2}",
            GatewayReduction = "Unable to place a range including digit {1} in {2}",
            R = "R",
            C = "C";

        /// <summary>
        /// Replaces each {n} with parms[n-1].ToString(), so Substitute(NakedSingle, 5, "Row 3")
        /// gives "Naked single digit 5 in Row 3". Unmatched placeholders stay as they are, and a
        /// null parameter throws.
        /// </summary>
        public static string Substitute(string s, params object[] parms)
        {
            int top = parms.GetLength(0);
            for (int n = 1; n <= top; n++)
            {
                s = s.Replace("{" + n + "}", parms[n - 1].ToString());
            }
            return s;
        }
    }
}
