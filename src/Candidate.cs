/*
 * Models one digit as a possible value of one cell. The constructor registers the candidate in the
 * digit's unit of each of the cell's three houses, at the cell's position in that house, builds
 * four DetailNode objects for the cell and those units, links each to the other three as peers,
 * and precomputes where the digit is drawn. Enable and Disable keep Available, the puzzle's
 * per-digit mask and the counts of the cell and its three units in step, and Cover, Uncover and
 * CoverSaveSolution forward the digit to all three houses.
 */
using System;
using System.Drawing;

namespace Game
{

    public class Candidate
    {
        public Puzzle Puzzle;
        public Cell Cell;
        public int Index;
        public Unit RowUnit;
        public Unit AscUnit;
        public Unit DesUnit;
        public DetailNode NodeCel;
        public DetailNode NodeRow;
        public DetailNode NodeAsc;
        public DetailNode NodeDes;
        public int Digit;
        public int DigitIndex;
        public bool Available;
        public int X;
        public int Y;
        public static System.Drawing.Font Font = new System.Drawing.Font("Courier New", 8.0f);
        public static SolidBrush Brush = new SolidBrush(Color.Gray);

        public bool IsRequired
        {
            get
            {
                if (RowUnit.IsRequired)
                {
                    return true;
                }
                else if (AscUnit.IsRequired)
                {
                    return true;
                }
                else if (DesUnit.IsRequired)
                {
                    return true;
                }
                else
                    return false;
            }
        }

        public Candidate(Cell c, int d)
        {
            Cell = c;
            Puzzle = c.Puzzle;
            Digit = d;
            DigitIndex = d - 1;
            // Cells take blocks of nine with digits at offsets 1 to 9: cell 2 with digit 5 gets
            // 2*9+5 = 23, and cell 1's digit 1 (10) follows cell 0's digit 9 (9).
            Index = c.Index * 9 + d;

            // set it on the row, asc and des units
            RowUnit = c.RowMbr.House.Units[d - 1];
            AscUnit = c.AscMbr.House.Units[d - 1];
            DesUnit = c.DesMbr.House.Units[d - 1];
            // Each unit's slot for the cell's position in that house is overwritten with this
            // candidate.
            RowUnit.Candidates[c.RowMbr.Index] = this;
            AscUnit.Candidates[c.AscMbr.Index] = this;
            DesUnit.Candidates[c.DesMbr.Index] = this;

            // create nodes
            NodeCel = new DetailNode(this, Cell);
            NodeRow = new DetailNode(this, RowUnit);
            NodeAsc = new DetailNode(this, AscUnit);
            NodeDes = new DetailNode(this, DesUnit);

            // store node als peers of each other
            NodeCel.Peer1 = NodeRow;
            NodeCel.Peer2 = NodeAsc;
            NodeCel.Peer3 = NodeDes;
            NodeRow.Peer1 = NodeCel;
            NodeRow.Peer2 = NodeAsc;
            NodeRow.Peer3 = NodeDes;
            NodeAsc.Peer1 = NodeCel;
            NodeAsc.Peer2 = NodeRow;
            NodeAsc.Peer3 = NodeDes;
            NodeDes.Peer1 = NodeCel;
            NodeDes.Peer2 = NodeRow;
            NodeDes.Peer3 = NodeAsc;


            // find the place to write the candidate on the cell
            switch (d)
            {
                // Digits form a 3 by 3 grid in the cell: 1, 4 and 7 sit in the left column, 2, 5
                // and 8 in the centre, and the rest on the right.
                case 1:
                case 4:
                case 7:
                    {
                        X = Cell.X + 7;
                        break;
                    }
                case 2:
                case 5:
                case 8:
                    {
                        X = Cell.X + Puzzle.CellHalfWidth - 5;
                        break;
                    }
                default:
                    {
                        X = Cell.X + Puzzle.CellWidth - 17;
                        break;
                    }
            }

            switch (d)
            {
                // 1 to 3 take the top row, 4 to 6 the middle row, and the rest the bottom row.
                case 1:
                case 2:
                case 3:
                    {
                        Y = Cell.Y + Puzzle.CellTipHeight - 3;
                        break;
                    }
                case 4:
                case 5:
                case 6:
                    {
                        Y = Cell.Y + Puzzle.CellTipHeight + Puzzle.CellSide / 2 - 6;
                        break;
                    }
                default:
                    {
                        Y = Cell.Y + Puzzle.CellHeight - 10;
                        break;
                    }
            }
        }

        public void Reset()
        {
            // Sets the flag directly, unlike Enable, so DigitMask, the Changed flag and every
            // CandidatesLeft count stay as they are.
            Available = true;
        }

        public void ResetDLX()
        {
            // Each node gets its own Puzzle.Random.Next() value, so the four calls advance the
            // shared generator four times.
            NodeCel.Enable(Puzzle.Random.Next());
            NodeRow.Enable(Puzzle.Random.Next());
            NodeAsc.Enable(Puzzle.Random.Next());
            NodeDes.Enable(Puzzle.Random.Next());
        }

        public void Paint(Graphics g)
        {
            g.DrawString(Digit.ToString(), Font, Brush, X, Y);
        }

        public void Toggle()
        {
            // Going through Enable and Disable keeps the mask and counts changing together with
            // the flag.
            if (Available)
            {
                Disable();
            }
            else
            {
                Enable();
            }
        }

        public void DisableDLX()
        {
            NodeCel.Disable();
            NodeRow.Disable();
            NodeAsc.Disable();
            NodeDes.Disable();
        }

        public void CoverSaveSolution()
        {
            // Same as Cover, but records the digit as the cell's solution before covering.
            Cell.Solution = Digit;
            Cell.RowMbr.House.Cover(Digit, Index);
            Cell.AscMbr.House.Cover(Digit, Index);
            Cell.DesMbr.House.Cover(Digit, Index);
        }

        public void Cover()
        {
            Cell.RowMbr.House.Cover(Digit, Index);
            Cell.AscMbr.House.Cover(Digit, Index);
            Cell.DesMbr.House.Cover(Digit, Index);
        }

        public void Uncover()
        {
            Cell.RowMbr.House.Uncover(Digit, Index);
            Cell.AscMbr.House.Uncover(Digit, Index);
            Cell.DesMbr.House.Uncover(Digit, Index);
        }

        public void Enable()
        {
            // The guard makes repeated calls harmless: counts change only when the flag flips, so
            // two Enable calls in a row raise CandidatesLeft once, and Disable below works the
            // same way.
            if (!Available)
            {
                Available = true;
                Puzzle.DigitMask[DigitIndex][Cell.Index] = true;
                Cell.CandidatesLeft++;
                // The non-short-circuit | evaluates both operands, and the cell is marked changed
                // only when markers are shown or this digit is the filter digit.
                if (Puzzle.ShowMarkers | Digit == Puzzle.FilterDigit)
                {
                    Cell.Changed = true;
                }
                RowUnit.CandidatesLeft++;
                AscUnit.CandidatesLeft++;
                DesUnit.CandidatesLeft++;
            }
        }

        public void Disable()
        {
            if (Available)
            {
                Available = false;
                Puzzle.DigitMask[DigitIndex][Cell.Index] = false;
                Cell.CandidatesLeft--;
                if (Puzzle.ShowMarkers | Digit == Puzzle.FilterDigit)
                {
                    Cell.Changed = true;
                }
                RowUnit.CandidatesLeft--;
                AscUnit.CandidatesLeft--;
                DesUnit.CandidatesLeft--;
            }
        }
    }
}
