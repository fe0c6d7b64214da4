/*
 * Holds one group of cells cleared together, copied into its own array.
 */
namespace Game;

public class SymmetrySet
{
    public Cell[] Cells;

    public SymmetrySet(params Cell[] c)
    {
        Cells = new Cell[c.Length];
        int i = 0;
        while (i < c.Length)
        {
            Cells[i] = c[i];
            i++;
        }
    }
}
