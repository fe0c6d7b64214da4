/*
 * Splits the puzzle's cells into groups whose givens are removed together, so clearing keeps the
 * chosen symmetry. The constructor dispatches on SymmetryType to one builder, which fills Sets and
 * sets Max to the last set index. The rotation builders use fixed index tables over Puzzle.Cells,
 * with cell 30 alone in the last set. The mirror builders pair members of the puzzle's Rows, Ascs
 * or Dess houses. ClearRandomSetGivens then picks a random clearable set and blanks all of its
 * cells at once.
 */
namespace Game;

using System;

public class Symmetry
{
    public SymmetryType Type;
    public SymmetrySet[] Sets;
    /// <summary>
    /// Index of the last set; each builder allocates Sets with Max + 1 entries.
    /// </summary>
    public int Max;

    /// <summary>
    /// The Puzzle must already have its Cells filled in. For the mirror types it also needs its
    /// Rows, Ascs or Dess houses with their Members. A type value matching no case leaves Sets null
    /// and Max 0.
    /// </summary>
    public Symmetry(SymmetryType t, Puzzle p)
    {
        Type = t;
        switch (Type)
        {
            case SymmetryType.None:
                InitNone(p);
                break;
            case SymmetryType.R180:
                InitR180(p);
                break;
            case SymmetryType.R120:
                InitR120(p);
                break;
            case SymmetryType.R060:
                InitR060(p);
                break;
            case SymmetryType.MRow:
                InitMRow(p);
                break;
            case SymmetryType.MAsc:
                InitMAsc(p);
                break;
            case SymmetryType.MDes:
                InitMDes(p);
                break;
            case SymmetryType.MVer:
                InitMVer(p);
                break;
        }
    }

    /// <summary>
    /// Every cell gets its own one-cell set, so each clear removes a single given.
    /// </summary>
    private void InitNone(Puzzle p)
    {
        Max = Puzzle.CellMax;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        do
        {
            Sets[i] = new SymmetrySet(new Cell[] { p.Cells[i] });
            i++;
        } while (i <= Puzzle.CellMax);
    }

    private void InitR180(Puzzle p)
    {
        // Pairs cell i with cell CellMax - i for i from 0 to 29, then adds cell 30 alone, giving
        // the 31 sets that Max 30 implies. If CellMax is 60, set 0 holds cells 0 and 60.
        Max = 30;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        do
        {
            Sets[i] = new SymmetrySet(new Cell[] { p.Cells[i], p.Cells[Puzzle.CellMax - i] });
            i++;
        } while (i <= 29);
        Sets[30] = new SymmetrySet(new Cell[] { p.Cells[30] });
    }

    private void InitR120(Puzzle p)
    {
        // Twenty hard-coded triples plus the lone cell 30 make 21 sets. The table indices must
        // match the Puzzle's cell numbering.
        Max = 20;
        Sets = new SymmetrySet[Max + 1];
        Sets[0] = new SymmetrySet(new Cell[] { p.Cells[0], p.Cells[34], p.Cells[56] });
        Sets[1] = new SymmetrySet(new Cell[] { p.Cells[1], p.Cells[42], p.Cells[50] });
        Sets[2] = new SymmetrySet(new Cell[] { p.Cells[2], p.Cells[49], p.Cells[43] });
        Sets[3] = new SymmetrySet(new Cell[] { p.Cells[3], p.Cells[55], p.Cells[35] });
        Sets[4] = new SymmetrySet(new Cell[] { p.Cells[4], p.Cells[60], p.Cells[26] });
        Sets[5] = new SymmetrySet(new Cell[] { p.Cells[6], p.Cells[33], p.Cells[51] });
        Sets[6] = new SymmetrySet(new Cell[] { p.Cells[7], p.Cells[41], p.Cells[44] });
        Sets[7] = new SymmetrySet(new Cell[] { p.Cells[8], p.Cells[48], p.Cells[36] });
        Sets[8] = new SymmetrySet(new Cell[] { p.Cells[9], p.Cells[54], p.Cells[27] });
        Sets[9] = new SymmetrySet(new Cell[] { p.Cells[10], p.Cells[59], p.Cells[18] });
        Sets[10] = new SymmetrySet(new Cell[] { p.Cells[13], p.Cells[32], p.Cells[45] });
        Sets[11] = new SymmetrySet(new Cell[] { p.Cells[14], p.Cells[40], p.Cells[37] });
        Sets[12] = new SymmetrySet(new Cell[] { p.Cells[15], p.Cells[47], p.Cells[28] });
        Sets[13] = new SymmetrySet(new Cell[] { p.Cells[16], p.Cells[53], p.Cells[19] });
        Sets[14] = new SymmetrySet(new Cell[] { p.Cells[17], p.Cells[58], p.Cells[11] });
        Sets[15] = new SymmetrySet(new Cell[] { p.Cells[21], p.Cells[31], p.Cells[38] });
        Sets[16] = new SymmetrySet(new Cell[] { p.Cells[22], p.Cells[39], p.Cells[29] });
        Sets[17] = new SymmetrySet(new Cell[] { p.Cells[23], p.Cells[46], p.Cells[20] });
        Sets[18] = new SymmetrySet(new Cell[] { p.Cells[24], p.Cells[52], p.Cells[12] });
        Sets[19] = new SymmetrySet(new Cell[] { p.Cells[25], p.Cells[57], p.Cells[5] });
        Sets[20] = new SymmetrySet(new Cell[] { p.Cells[30] });
    }

    private void InitR060(Puzzle p)
    {
        // Ten six-cell groups plus cell 30. Each group joins two R120 triples; for example, set 0
        // here is R120 set 0 (cells 0, 34, 56) merged with R120 set 4 (cells 4, 60, 26).
        Max = 10;
        Sets = new SymmetrySet[Max + 1];
        Sets[0] = new SymmetrySet(new Cell[] { p.Cells[0], p.Cells[4], p.Cells[34], p.Cells[60], p.Cells[56], p.Cells[26] });
        Sets[1] = new SymmetrySet(new Cell[] { p.Cells[1], p.Cells[10], p.Cells[42], p.Cells[59], p.Cells[50], p.Cells[18] });
        Sets[2] = new SymmetrySet(new Cell[] { p.Cells[2], p.Cells[17], p.Cells[49], p.Cells[58], p.Cells[43], p.Cells[11] });
        Sets[3] = new SymmetrySet(new Cell[] { p.Cells[3], p.Cells[25], p.Cells[55], p.Cells[57], p.Cells[35], p.Cells[5] });
        Sets[4] = new SymmetrySet(new Cell[] { p.Cells[6], p.Cells[9], p.Cells[33], p.Cells[54], p.Cells[51], p.Cells[27] });
        Sets[5] = new SymmetrySet(new Cell[] { p.Cells[7], p.Cells[16], p.Cells[41], p.Cells[53], p.Cells[44], p.Cells[19] });
        Sets[6] = new SymmetrySet(new Cell[] { p.Cells[8], p.Cells[24], p.Cells[48], p.Cells[52], p.Cells[36], p.Cells[12] });
        Sets[7] = new SymmetrySet(new Cell[] { p.Cells[13], p.Cells[15], p.Cells[32], p.Cells[47], p.Cells[45], p.Cells[28] });
        Sets[8] = new SymmetrySet(new Cell[] { p.Cells[14], p.Cells[23], p.Cells[40], p.Cells[46], p.Cells[37], p.Cells[20] });
        Sets[9] = new SymmetrySet(new Cell[] { p.Cells[21], p.Cells[22], p.Cells[31], p.Cells[39], p.Cells[38], p.Cells[29] });
        Sets[10] = new SymmetrySet(new Cell[] { p.Cells[30] });
    }

    private void InitMRow(Puzzle p)
    {
        // Walks houses 0 to 4 of Rows. For num below 4, member j of row num is paired with member
        // j of row 8 - num. Members of row 4 stay single. Max 34 requires rows 0 to 4 to hold
        // exactly 35 members in total; otherwise i runs past or stops short of the array.
        Max = 34;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        int num = 0;
        do
        {
            // The loop length comes from row num, so the partner row 8 - num must have at least
            // that many members.
            for (int j = 0; j < p.Rows[num].Size; j++)
            {
                if (num < 4)
                {
                    Sets[i] = new SymmetrySet(new Cell[]
                    {
                        p.Rows[num].Members[j].Cell, p.Rows[8 - num].Members[j].Cell
                    });
                }
                else
                {
                    Sets[i] = new SymmetrySet(new Cell[] { p.Rows[num].Members[j].Cell });
                }

                i++;
            }

            num++;
        } while (num <= 4);
    }

    private void InitMAsc(Puzzle p)
    {
        // Same scheme as InitMRow, over Ascs: Ascs[num] is paired with Ascs[8 - num] for num below
        // 4, and Ascs[4] members stay single.
        Max = 34;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        int num = 0;
        do
        {
            for (int j = 0; j < p.Ascs[num].Size; j++)
            {
                if (num < 4)
                {
                    Sets[i] = new SymmetrySet(new Cell[]
                    {
                        p.Ascs[num].Members[j].Cell, p.Ascs[8 - num].Members[j].Cell
                    });
                }
                else
                {
                    Sets[i] = new SymmetrySet(new Cell[] { p.Ascs[num].Members[j].Cell });
                }

                i++;
            }

            num++;
        } while (num <= 4);
    }

    private void InitMDes(Puzzle p)
    {
        // Same scheme as InitMRow, over Dess: Dess[num] is paired with Dess[8 - num] for num below
        // 4, and Dess[4] members stay single.
        Max = 34;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        int num = 0;
        do
        {
            for (int j = 0; j < p.Dess[num].Size; j++)
            {
                if (num < 4)
                {
                    Sets[i] = new SymmetrySet(new Cell[]
                    {
                        p.Dess[num].Members[j].Cell, p.Dess[8 - num].Members[j].Cell
                    });
                }
                else
                {
                    Sets[i] = new SymmetrySet(new Cell[] { p.Dess[num].Members[j].Cell });
                }

                i++;
            }

            num++;
        } while (num <= 4);
    }

    private void InitMVer(Puzzle p)
    {
        // Pairs cells inside each of rows 0 to 8: member j goes with member size - 1 - j, stopping
        // at the middle. A row of 5 has middle 2 and gives {0,4}, {1,3}, {2}. A row of 6 also has
        // middle 2 and gives {0,5}, {1,4}, {2,3}. All nine rows together must yield the 33 sets
        // that Max 32 allows.
        Max = 32;
        Sets = new SymmetrySet[Max + 1];
        int i = 0;
        int num = 0;
        do
        {
            int size = p.Rows[num].Size;
            int middle = (size - 1) / 2;
            bool odd = size % 2 > 0;
            for (int j = 0; j <= middle; j++)
            {
                // Only the exact middle of an odd-sized row stands alone. In an even row, j ==
                // middle still pairs with its mirror member.
                if (j == middle & odd)
                {
                    Sets[i] = new SymmetrySet(new Cell[] { p.Rows[num].Members[j].Cell });
                }
                else
                {
                    Sets[i] = new SymmetrySet(new Cell[]
                    {
                        p.Rows[num].Members[j].Cell,
                        p.Rows[num].Members[size - 1 - j].Cell
                    });
                }

                i++;
            }

            num++;
        } while (num <= 8);
    }

    /// <summary>
    /// Starts at a random set and scans forward, wrapping to 0, until it finds a set whose first
    /// cell can still be cleared. Only Cells[0] is tested, so all cells of a set are expected to
    /// share that state. At least one set must still be clearable, or the scan never ends.
    /// </summary>
    public SymmetrySet ClearRandomSetGivens(Random random, ref int availableKills)
    {
        int i = random.Next(Sets.Length);
        while (!Sets[i].Cells[0].CanClear)
        {
            i++;
            if (i == Sets.Length)
            {
                i = 0;
            }
        }

        SymmetrySet symmetrySet = Sets[i];
        // Each cell is marked not clearable and its Given set to 0. availableKills drops by one
        // per cell, so a pair costs 2 and an R060 group costs 6.
        for (int j = 0; j < symmetrySet.Cells.Length; j++)
        {
            symmetrySet.Cells[j].CanClear = false;
            symmetrySet.Cells[j].Given = 0;
            availableKills--;
        }

        return symmetrySet;
    }
}
