/*
 * Models a nine-row board of six-sided cells, where each cell sits in a row house, an ascending
 * house and a descending house, along with the dancing-links structure used to search it. Cell
 * works out its hexagon geometry and wedge shapes when it is built. SetNeighbours links it to
 * nearby cells once every cell and house exists. It paints itself in one of three styles,
 * hit-tests mouse points, and on SetDigit removes the placed digit from its three houses. Cell
 * derives from Constraint, so each cell is also a mandatory column: Cover and Uncover hide and
 * restore a column together with the other nodes of each row in it. Constraints enter
 * Puzzle.Constraints in creation order, with the root in slot 0.
 */
using System;
using System.Drawing;

namespace Game
{
    [System.Diagnostics.DebuggerDisplay("cell name={Name} given={Given} solution={Solution}")]
    public class Cell : Constraint
    {
        /// <summary>
        /// Drawing objects are static, so one set of brushes and pens is created and shared by
        /// every cell. BackBrush fills ordinary cells and ClueBrush fills cells whose digit equals
        /// their given.
        /// </summary>
        public static SolidBrush BackBrush = new SolidBrush(Color.FromArgb(241, 242, 245));
        public static SolidBrush ClueBrush = new SolidBrush(Color.FromArgb(220, 230, 237));
        public static Pen BorderPen = new Pen(Color.FromArgb(192, 192, 192));
        public static Pen SelPen = new Pen(Color.FromArgb(255, 0, 0));
        public static Font Font = new Font("Courier New", 24f, FontStyle.Bold);
        public static SolidBrush ForeBrush = new SolidBrush(Color.FromArgb(0, 0, 128));
        /// <summary>
        /// Bevel pens for the normal style, from lightest to darkest. The constructor maps them so
        /// the upper-left edges are light and the lower-right edges are dark.
        /// </summary>
        public static Pen SidePen0 = new Pen(Color.FromArgb(255, 255, 255));
        public static Pen SidePen1 = new Pen(Color.FromArgb(250, 250, 250));
        public static Pen SidePen2 = new Pen(Color.FromArgb(248, 248, 248));
        public static Pen SidePen3 = new Pen(Color.FromArgb(232, 232, 232));
        public static Pen SidePen4 = new Pen(Color.FromArgb(226, 226, 226));
        public static Pen SidePen5 = new Pen(Color.FromArgb(216, 216, 216));
        /// <summary>
        /// Filter-mode colours. FiltBrushR fills the whole cell, and FiltBrushO shades the wedges
        /// of a house whose unit reports IsRequired false.
        /// </summary>
        public static Pen FiltPen0 = new Pen(Color.FromArgb(216, 251, 210));
        public static Pen FiltPen1 = new Pen(Color.FromArgb(206, 247, 200));
        public static Pen FiltPen2 = new Pen(Color.FromArgb(196, 244, 190));
        public static SolidBrush FiltBrushR = new SolidBrush(Color.FromArgb(186, 241, 180));
        public static SolidBrush FiltBrushO = new SolidBrush(Color.FromArgb(196, 221, 190));
        public static Pen FiltPen3 = new Pen(Color.FromArgb(166, 221, 160));
        public static Pen FiltPen4 = new Pen(Color.FromArgb(156, 211, 150));
        public static Pen FiltPen5 = new Pen(Color.FromArgb(146, 201, 140));
        /// <summary>
        /// Solved-board style: highlight pen for the three upper-left edges, a fill, and a darker
        /// pen for the three lower-right edges.
        /// </summary>
        public static Pen DonePenH = new Pen(Color.FromArgb(255, 255, 255));
        public static SolidBrush DoneBrush = new SolidBrush(Color.FromArgb(255, 255, 240));
        public static Pen DonePenD = new Pen(Color.FromArgb(240, 240, 190));

        /// <summary>
        /// Neighbour links. They stay null until SetNeighbours runs, and they wrap around the board
        /// edges.
        /// </summary>
        public Cell CellRight;
        public Cell CellLeft;
        public Cell CellNext;
        public Cell CellPrevious;
        public Cell CellDown;
        public Cell CellUp;
        /// <summary>
        /// X and Y are the top-left corner of the hexagon's bounding box. DigX and DigY give the
        /// origin for drawing the placed digit, offset 12 and 14 pixels into the cell.
        /// </summary>
        public int X;
        public int Y;
        public int DigX;
        public int DigY;
        /// <summary>
        /// Outline lists the six vertices clockwise from the top tip. Side k runs from point k to
        /// point k+1, and side 5 closes back to point 0.
        /// </summary>
        public Point[] Outline;
        public Point[] InLine;
        /// <summary>
        /// Each A/B pair is a triangle from two inset corners to the cell centre. Row wedges sit on
        /// the left and right vertical edges, ascending wedges on the upper-right and lower-left,
        /// and descending wedges on the upper-left and lower-right, so each pair follows its
        /// house's direction.
        /// </summary>
        public Point[] RowLineA;
        public Point[] RowLineB;
        public Point[] AscLineA;
        public Point[] AscLineB;
        public Point[] DesLineA;
        public Point[] DesLineB;
        /// <summary>
        /// Per-side pens indexed like the sides of InLine. The same table position is used
        /// whichever style is painted.
        /// </summary>
        public Pen[] SidePen;
        public Pen[] DonePen;
        public Pen[] FiltPen;
        public Point[] SelLine;
        public int Index;
        public HouseMember RowMbr;
        public HouseMember AscMbr;
        public HouseMember DesMbr;
        /// <summary>
        /// Bit set over cell indices holding every cell that shares a row, ascending or descending
        /// house with this one, excluding the cell itself.
        /// </summary>
        public BitMask PeerMask;
        /// <summary>
        /// Dirty flag. Reset and SetDigit set it and Paint clears it.
        /// </summary>
        public bool Changed;
        /// <summary>
        /// Digit is the placed value, with 0 meaning empty. Given is the clue value and Solution
        /// the known answer, and both are 0 when absent.
        /// </summary>
        public int Digit;
        public int Solution;
        public int Given;
        public bool CanClear;

        public string Name => Language.R + RowMbr.House.Number + Language.C + RowMbr.Text;

        /// <summary>
        /// Lists the digits still available in ascending order, or the placed digit if there is
        /// one. For example, with candidates 2, 5 and 7 left it returns "257".
        /// </summary>
        public string CandidateString
        {
            get
            {
                if (Digit <= 0)
                {
                    string candidateString = string.Empty;
                    int num = 0;
                    while (true)
                    {
                        if (Candidates[num].Available)
                        {
                            candidateString += (num + 1).ToString();
                        }

                        num++;
                        if (num > 8)
                        {
                            break;
                        }
                    }

                    return candidateString;
                }

                return Digit.ToString();
            }
        }

        /// <summary>
        /// Calls the base constructor with 9 candidates, marked mandatory, which puts this cell in
        /// the next free Puzzle.Constraints slot. The root constraint must therefore already be in
        /// slot 0. r, a and d are the cell's row, ascending and descending houses, and rx, ax and
        /// dx its position in each.
        /// </summary>
        public Cell(Puzzle p, int n, House r, int rx, House a, int ax, House d, int dx)
            : base(9, p, m: true)
        {
            Outline = new Point[6];
            InLine = new Point[6];
            RowLineA = new Point[3];
            RowLineB = new Point[3];
            AscLineA = new Point[3];
            AscLineB = new Point[3];
            DesLineA = new Point[3];
            DesLineB = new Point[3];
            SidePen = new Pen[6];
            DonePen = new Pen[6];
            FiltPen = new Pen[6];
            SelLine = new Point[6];
            Puzzle = p;
            Index = n;
            RowMbr = new HouseMember(this, r, rx);
            AscMbr = new HouseMember(this, a, ax);
            DesMbr = new HouseMember(this, d, dx);
            // Each row drops one CellHeight. Horizontally, every step along the ascending house
            // moves one full cell width right and every row down moves half a width left, so
            // adjacent rows interlock. For example, row 0 with ascending index 0 starts at 4 +
            // 4·CellHalfWidth, while row 4 with ascending index 0 starts at x = 4.
            Y = 25 + r.Index * Puzzle.CellHeight;
            X = 4 + (a.Index * 2 - r.Index + 4) * Puzzle.CellHalfWidth;
            DigX = X + 12;
            DigY = Y + 14;
            Outline[0] = new Point(X + Puzzle.CellHalfWidth, Y);
            Outline[1] = new Point(X + Puzzle.CellWidth, Y + Puzzle.CellTipHeight);
            Outline[2] = new Point(X + Puzzle.CellWidth, Y + Puzzle.CellHeight);
            Outline[3] = new Point(X + Puzzle.CellHalfWidth, Y + Puzzle.CellFullHeight);
            Outline[4] = new Point(X, Y + Puzzle.CellHeight);
            Outline[5] = new Point(X, Y + Puzzle.CellTipHeight);
            // InLine is the outline pulled one pixel inward, so fills and bevel lines stay inside
            // the grey border drawn on Outline.
            InLine[0] = new Point(Outline[0].X, Outline[0].Y + 1);
            InLine[1] = new Point(Outline[1].X - 1, Outline[1].Y + 1);
            InLine[2] = new Point(Outline[2].X - 1, Outline[2].Y - 1);
            InLine[3] = new Point(Outline[3].X, Outline[3].Y - 1);
            InLine[4] = new Point(Outline[4].X + 1, Outline[4].Y - 1);
            InLine[5] = new Point(Outline[5].X + 1, Outline[5].Y + 1);
            RowLineA[0] = new Point(InLine[1].X - 1, InLine[1].Y);
            RowLineA[1] = new Point(InLine[2].X - 1, InLine[2].Y);
            RowLineA[2] = new Point(Outline[3].X + 2, Y + Puzzle.CellFullHeight / 2);
            RowLineB[0] = new Point(InLine[4].X + 1, InLine[4].Y);
            RowLineB[1] = new Point(InLine[5].X + 1, InLine[5].Y);
            RowLineB[2] = new Point(Outline[3].X - 2, Y + Puzzle.CellFullHeight / 2);
            AscLineA[0] = new Point(InLine[0].X, InLine[0].Y + 1);
            AscLineA[1] = new Point(InLine[1].X - 1, InLine[1].Y);
            AscLineA[2] = new Point(Outline[3].X + 1, Y + Puzzle.CellFullHeight / 2 - 1);
            AscLineB[0] = new Point(InLine[3].X, InLine[3].Y - 1);
            AscLineB[1] = new Point(InLine[4].X + 1, InLine[4].Y);
            AscLineB[2] = new Point(Outline[3].X - 1, Y + Puzzle.CellFullHeight / 2 + 1);
            DesLineA[0] = new Point(InLine[0].X, InLine[0].Y + 1);
            DesLineA[1] = new Point(InLine[5].X + 1, InLine[5].Y);
            DesLineA[2] = new Point(Outline[3].X - 1, Y + Puzzle.CellFullHeight / 2 - 1);
            DesLineB[0] = new Point(InLine[2].X - 1, InLine[2].Y);
            DesLineB[1] = new Point(InLine[3].X, InLine[3].Y - 1);
            DesLineB[2] = new Point(Outline[3].X + 1, Y + Puzzle.CellFullHeight / 2 + 1);
            // The selection outline is inset one more pixel than InLine, so the red border sits
            // inside the bevel.
            SelLine[0] = new Point(InLine[0].X, InLine[0].Y + 1);
            SelLine[1] = new Point(InLine[1].X - 1, InLine[1].Y);
            SelLine[2] = new Point(InLine[2].X - 1, InLine[2].Y);
            SelLine[3] = new Point(InLine[3].X, InLine[3].Y - 1);
            SelLine[4] = new Point(InLine[4].X + 1, InLine[4].Y);
            SelLine[5] = new Point(InLine[5].X + 1, InLine[5].Y);
            // Brightness rises in side order 2, 1, 3, 0, 4, 5. Paint draws sides in that same
            // order, so the lighter edge wins at each shared corner.
            SidePen[5] = SidePen0;
            SidePen[4] = SidePen1;
            SidePen[0] = SidePen2;
            SidePen[3] = SidePen3;
            SidePen[1] = SidePen4;
            SidePen[2] = SidePen5;
            FiltPen[5] = FiltPen0;
            FiltPen[4] = FiltPen1;
            FiltPen[0] = FiltPen2;
            FiltPen[3] = FiltPen3;
            FiltPen[1] = FiltPen4;
            FiltPen[2] = FiltPen5;
            DonePen[5] = DonePenH;
            DonePen[4] = DonePenH;
            DonePen[0] = DonePenH;
            DonePen[3] = DonePenD;
            DonePen[1] = DonePenD;
            DonePen[2] = DonePenD;
            int num = 0;
            do
            {
                Candidates[num] = new Candidate(this, num + 1);
                num++;
            }
            while (num <= 8);
        }

        /// <summary>
        /// With fromDLX true, the clue and solution survive and only the working state is cleared.
        /// With false, the cell becomes fully blank.
        /// </summary>
        public void Reset(bool fromDLX)
        {
            // Restores CandidatesLeft to the initial 9 before each candidate resets itself.
            ResetConstraint();
            Changed = true;
            Digit = 0;
            if (!fromDLX)
            {
                Given = 0;
                Solution = 0;
            }

            int num = 0;
            do
            {
                Candidates[num].Reset();
                num++;
            }
            while (num <= 8);
        }

        /// <summary>
        /// Needs every cell, row and house to exist, because it reads other rows' members and
        /// Puzzle.Cells.
        /// </summary>
        public void SetNeighbours()
        {
            PeerMask = RowMbr.House.Mask.Or(AscMbr.House.Mask.Or(DesMbr.House.Mask));
            PeerMask[Index] = false;
            // Left and right wrap within the row. Previous and next follow reading order across
            // rows, and the first and last cells of the board wrap to each other.
            if (RowMbr.Index == 0)
            {
                CellLeft = RowMbr.House.Members[RowMbr.House.Size - 1].Cell;
                if (RowMbr.House.Index == 0)
                {
                    CellPrevious = Puzzle.Cells[Puzzle.CellMax];
                }
                else
                {
                    CellPrevious = Puzzle.Rows[RowMbr.House.Index - 1].Members[Puzzle.Rows[RowMbr.House.Index - 1].Size - 1].Cell;
                }
            }
            else
            {
                CellLeft = RowMbr.House.Members[RowMbr.Index - 1].Cell;
                CellPrevious = RowMbr.House.Members[RowMbr.Index - 1].Cell;
            }

            if (RowMbr.Index == RowMbr.House.Size - 1)
            {
                CellRight = RowMbr.House.Members[0].Cell;
                if (RowMbr.House.Index == 8)
                {
                    CellNext = Puzzle.Cells[0];
                }
                else
                {
                    CellNext = Puzzle.Rows[RowMbr.House.Index + 1].Members[0].Cell;
                }
            }
            else
            {
                CellRight = RowMbr.House.Members[RowMbr.Index + 1].Cell;
                CellNext = RowMbr.House.Members[RowMbr.Index + 1].Cell;
            }

            // Moving down keeps the member index in rows 0–3 and shifts it one left in rows 4–7,
            // clamped at 0. Row 8 wraps to row 0. For example, row 2 member 3 goes to row 3 member
            // 3, and row 6 member 3 goes to row 7 member 2.
            if (RowMbr.House.Index < 4)
            {
                CellDown = Puzzle.Rows[RowMbr.House.Index + 1].Members[RowMbr.Index].Cell;
            }
            else if (RowMbr.House.Index == 8)
            {
                CellDown = Puzzle.Rows[0].Members[RowMbr.Index].Cell;
            }
            else if (RowMbr.Index == 0)
            {
                CellDown = Puzzle.Rows[RowMbr.House.Index + 1].Members[0].Cell;
            }
            else
            {
                CellDown = Puzzle.Rows[RowMbr.House.Index + 1].Members[RowMbr.Index - 1].Cell;
            }

            // Moving up mirrors moving down. Rows 5–8 shift one right in the row above, and row 0
            // wraps to row 8. Rows 1–4 keep the index, except the last member goes to index
            // Size−2, which is the last member of a row that is one cell shorter.
            if (RowMbr.House.Index > 4)
            {
                CellUp = Puzzle.Rows[RowMbr.House.Index - 1].Members[RowMbr.Index + 1].Cell;
            }
            else if (RowMbr.House.Index == 0)
            {
                CellUp = Puzzle.Rows[8].Members[RowMbr.Index].Cell;
            }
            else if (RowMbr.Index == RowMbr.House.Size - 1)
            {
                CellUp = Puzzle.Rows[RowMbr.House.Index - 1].Members[RowMbr.House.Size - 2].Cell;
            }
            else
            {
                CellUp = Puzzle.Rows[RowMbr.House.Index - 1].Members[RowMbr.Index].Cell;
            }
        }

        /// <summary>
        /// Chooses one background style in priority order: solved, then filter digit still possible
        /// here, then normal. It then adds the selection border and the digit, or the candidate
        /// markers if no digit is placed.
        /// </summary>
        public void Paint(Graphics g, bool sel)
        {
            Changed = false;
            if (Puzzle.Solved)
            {
                g.FillPolygon(DoneBrush, InLine);
                g.DrawPolygon(BorderPen, Outline);
                g.DrawLine(DonePen[2], InLine[2], InLine[3]);
                g.DrawLine(DonePen[1], InLine[1], InLine[2]);
                g.DrawLine(DonePen[3], InLine[3], InLine[4]);
                g.DrawLine(DonePen[0], InLine[0], InLine[1]);
                g.DrawLine(DonePen[4], InLine[4], InLine[5]);
                g.DrawLine(DonePen[5], InLine[5], InLine[0]);
            }
            else if (Puzzle.FilterDigit > 0 && Candidates[Puzzle.FilterDigit - 1].Available)
            {
                g.FillPolygon(FiltBrushR, InLine);
                // The unit object reached through each house's candidate decides whether that
                // house's pair of wedges gets the second filter shade.
                if (!Candidates[Puzzle.FilterDigit - 1].RowUnit.IsRequired)
                {
                    g.FillPolygon(FiltBrushO, RowLineA);
                    g.FillPolygon(FiltBrushO, RowLineB);
                }

                if (!Candidates[Puzzle.FilterDigit - 1].AscUnit.IsRequired)
                {
                    g.FillPolygon(FiltBrushO, AscLineA);
                    g.FillPolygon(FiltBrushO, AscLineB);
                }

                if (!Candidates[Puzzle.FilterDigit - 1].DesUnit.IsRequired)
                {
                    g.FillPolygon(FiltBrushO, DesLineA);
                    g.FillPolygon(FiltBrushO, DesLineB);
                }

                g.DrawPolygon(BorderPen, Outline);
                g.DrawLine(FiltPen[2], InLine[2], InLine[3]);
                g.DrawLine(FiltPen[1], InLine[1], InLine[2]);
                g.DrawLine(FiltPen[3], InLine[3], InLine[4]);
                g.DrawLine(FiltPen[0], InLine[0], InLine[1]);
                g.DrawLine(FiltPen[4], InLine[4], InLine[5]);
                g.DrawLine(FiltPen[5], InLine[5], InLine[0]);
            }
            else
            {
                if ((Given > 0) & (Digit == Given))
                {
                    g.FillPolygon(ClueBrush, InLine);
                }
                else
                {
                    g.FillPolygon(BackBrush, InLine);
                }

                g.DrawPolygon(BorderPen, Outline);
                g.DrawLine(SidePen[2], InLine[2], InLine[3]);
                g.DrawLine(SidePen[1], InLine[1], InLine[2]);
                g.DrawLine(SidePen[3], InLine[3], InLine[4]);
                g.DrawLine(SidePen[0], InLine[0], InLine[1]);
                g.DrawLine(SidePen[4], InLine[4], InLine[5]);
                g.DrawLine(SidePen[5], InLine[5], InLine[0]);
            }

            // sel lets the caller paint without the selection border even for the selected cell.
            if (sel && Puzzle.Selected == this)
            {
                g.DrawPolygon(SelPen, SelLine);
            }

            if (Digit > 0)
            {
                if (Puzzle.Solved)
                {
                    // A placed digit is drawn in tan on a solved board and in navy otherwise. The
                    // early return stops candidate markers from being drawn over it.
                    g.DrawString(Digit.ToString(), Font, Brushes.Tan, DigX, DigY);
                    return;
                }

                g.DrawString(Digit.ToString(), Font, ForeBrush, DigX, DigY);
                return;
            }

            if (!Puzzle.ShowMarkers)
            {
                return;
            }

            int num = 0;
            do
            {
                if (Candidates[num].Available)
                {
                    Candidates[num].Paint(g);
                }

                num++;
            }
            while (num <= 8);
        }

        /// <summary>
        /// Tests the point against the hexagon in three horizontal bands: the top triangle, the
        /// rectangular middle, and the bottom triangle. Each slanted edge is checked by comparing y
        /// against a line rising TipHeight over HalfWidth. Multiplying before dividing keeps the
        /// integer division accurate.
        /// </summary>
        public bool IsHit(int mx, int my)
        {
            if (mx < X)
            {
                return false;
            }

            if (mx >= X + Puzzle.CellWidth)
            {
                return false;
            }

            if (my >= Y && my <= Y + Puzzle.CellTipHeight - 1)
            {
                // fromCentre is the horizontal distance from the top tip. At the centre (0) any y
                // in the band hits. At fromCentre = HalfWidth the limit becomes Y+TipHeight, which
                // is outside the band, so the corner misses.
                int fromCentre = (mx >= X + Puzzle.CellHalfWidth) ? mx - (X + Puzzle.CellHalfWidth) : X + Puzzle.CellHalfWidth - mx;
                return my >= Y + fromCentre * Puzzle.CellTipHeight / Puzzle.CellHalfWidth;
            }

            if (my >= Y + Puzzle.CellTipHeight && my <= Y + Puzzle.CellHeight)
            {
                return true;
            }

            if (my >= Y + Puzzle.CellHeight + 1 && my <= Y + Puzzle.CellFullHeight)
            {
                // fromSide is the distance from the nearer vertical edge. At 0 the bound is
                // Y+CellHeight, so the strict comparison rejects every row of the band there.
                int fromSide = (mx < X + Puzzle.CellHalfWidth) ? mx - X : X + Puzzle.CellWidth - mx;
                return my < Y + Puzzle.CellHeight + fromSide * Puzzle.CellTipHeight / Puzzle.CellHalfWidth;
            }

            return false;
        }

        /// <summary>
        /// Returns the single remaining candidate digit. It returns 0 if a digit is already placed,
        /// if more or fewer than one candidate is counted, or if the scan finds none available.
        /// </summary>
        public int LastCandidate()
        {
            if (Digit > 0)
            {
                return 0;
            }

            if (CandidatesLeft != 1)
            {
                return 0;
            }

            int num = 0;
            while (true)
            {
                if (Candidates[num].Available)
                {
                    return num + 1;
                }

                num++;
                if (num > 8)
                {
                    break;
                }
            }

            return 0;
        }

        /// <summary>
        /// ix is a 1-based rank among available candidates. With 2, 5 and 7 available, ix=2 gives
        /// 5. An ix of 0 or below, or one larger than the count, gives 0, as does a placed cell.
        /// </summary>
        public int GetAvailableDigit(int ix)
        {
            if (Digit > 0)
            {
                return 0;
            }

            int count = 0;
            int i = 0;
            while (true)
            {
                if (Candidates[i].Available)
                {
                    count++;
                    if (count == ix)
                    {
                        break;
                    }
                }

                i++;
                if (i > 8)
                {
                    return 0;
                }
            }

            return i + 1;
        }

        /// <summary>
        /// Uses the same checks as LastCandidate, but places the digit through SetDigit and reports
        /// whether a placement happened.
        /// </summary>
        public bool PlaceLastCandidate()
        {
            if (Digit > 0 || CandidatesLeft != 1)
            {
                return false;
            }

            int num = 0;
            while (true)
            {
                if (Candidates[num].Available)
                {
                    break;
                }

                num++;
                if (num > 8)
                {
                    return false;
                }
            }

            SetDigit(num + 1);
            return true;
        }

        public void SetSolution()
        {
            if (Solution > 0)
            {
                SetDigit(Solution);
            }
        }

        public void SetGiven()
        {
            if (Given > 0)
            {
                SetDigit(Given);
            }
        }

        /// <summary>
        /// d must be 1–9 because it indexes Candidates[d−1]. In Setup mode the placement also
        /// becomes the clue.
        /// </summary>
        public void SetDigit(int d)
        {
            Digit = d;
            if (Puzzle.Mode == Mode.Setup)
            {
                Given = d;
            }

            Changed = true;
            Puzzle.AddPlacement();
            // Marks d as required in all three houses. It then disables every other candidate in
            // this cell and candidate d in every other member of each house, which also removes
            // the matching dancing-links nodes.
            RowMbr.House.SetRequired(d, true);
            AscMbr.House.SetRequired(d, true);
            DesMbr.House.SetRequired(d, true);
            int num = 1;
            do
            {
                if (num != d)
                {
                    Candidates[num - 1].Disable();
                }

                num++;
            }
            while (num <= 9);
            foreach (HouseMember member in RowMbr.House.Members)
            {
                if (member.Index != RowMbr.Index)
                {
                    member.Cell.Candidates[d - 1].Disable();
                }
            }

            foreach (HouseMember member in AscMbr.House.Members)
            {
                if (member.Index != AscMbr.Index)
                {
                    member.Cell.Candidates[d - 1].Disable();
                }
            }

            foreach (HouseMember member in DesMbr.House.Members)
            {
                if (member.Index != DesMbr.Index)
                {
                    member.Cell.Candidates[d - 1].Disable();
                }
            }
        }
    }

    /// <summary>
    /// A column of the dancing-links matrix. Only the root uses the public constructor. Other
    /// constraints use the protected one, which places them in Puzzle.Constraints.
    /// </summary>
    public class Constraint : Node
    {
        public Puzzle Puzzle;
        public int InitialSize;
        /// <summary>
        /// On the root, Size first counts the filled Constraints slots during construction, then
        /// the mandatory columns after ResetDLX. On other columns it counts the linked nodes below
        /// the header.
        /// </summary>
        public int Size;
        public Candidate[] Candidates;
        public int CandidatesLeft;
        /// <summary>
        /// Next and Previous form the circular header list hanging off Root. Up and Down, from
        /// Node, form the circular list of nodes in this column.
        /// </summary>
        public bool IsRoot;
        public Constraint Root;
        public Constraint Next;
        public Constraint Previous;
        public bool IsCovered;
        public bool IsMandatory;
        public int IndirectCoverID;

        /// <summary>
        /// The root starts as a one-element ring with Size 1, so the first registered constraint
        /// goes into slot 1.
        /// </summary>
        public Constraint(Puzzle p)
        {
            IsRoot = true;
            Puzzle = p;
            Root = this;
            Head = this;
            Up = this;
            Down = this;
            Next = this;
            Previous = this;
            InitialSize = 0;
            Size = 1;
        }

        protected Constraint(int s, Puzzle p, bool m)
        {
            IsRoot = false;
            IsMandatory = m;
            Puzzle = p;
            IsHead = true;
            Root = p.Constraints[0];
            p.Constraints[Root.Size] = this;
            Root.Size++;
            Head = this;
            InitialSize = s;
            if (s > 0)
            {
                Candidates = new Candidate[s];
            }
        }

        /// <summary>
        /// The root must be reset before the others: it empties the header ring and zeroes its own
        /// Size, and each mandatory column then appends itself before the root and adds one to
        /// Root.Size. Optional columns stay out of the ring. Every column starts empty, with Up and
        /// Down pointing to itself and Size 0.
        /// </summary>
        public void ResetDLX(int r)
        {
            if (IsRoot)
            {
                Next = this;
                Previous = this;
            }
            else
            {
                if (IsMandatory)
                {
                    Root.Previous.Next = this;
                    Previous = Root.Previous;
                    Root.Previous = this;
                    Next = Root;
                    Root.Size++;
                }
                else
                {
                    Next = this;
                    Previous = this;
                }

                Up = this;
                Down = this;
            }

            IsCovered = false;
            IndirectCoverID = 0;
            Size = 0;
            RandomNumber = r;
        }

        /// <summary>
        /// Takes the column out of the header ring. For every node in the column, it unlinks that
        /// node's three peers from their own columns. Root.Size drops by one, and the IsCovered
        /// guard makes a repeated Cover do nothing.
        /// </summary>
        public void Cover()
        {
            if (!IsCovered)
            {
                IsCovered = true;
                Next.Previous = Previous;
                Previous.Next = Next;
                Root.Size--;
                for (Node down = Down; !down.IsHead; down = down.Down)
                {
                    down.Peer1.Unlink();
                    down.Peer2.Unlink();
                    down.Peer3.Unlink();
                }
            }
        }

        /// <summary>
        /// Walks upward and relinks the peers in reverse order, 3, 2, 1, which undoes Cover
        /// exactly. This requires that columns be uncovered in the reverse order they were covered.
        /// </summary>
        public void Uncover()
        {
            if (IsCovered)
            {
                for (Node up = Up; !up.IsHead; up = up.Up)
                {
                    up.Peer3.Relink();
                    up.Peer2.Relink();
                    up.Peer1.Relink();
                }

                Next.Previous = this;
                Previous.Next = this;
                IsCovered = false;
                Root.Size++;
            }
        }

        /// <summary>
        /// Called by DetailNode when it joins or leaves this column, keeping Size equal to the
        /// number of linked nodes.
        /// </summary>
        public void Increment()
        {
            Size++;
        }

        public void Decrement()
        {
            Size--;
        }

        protected void ResetConstraint()
        {
            CandidatesLeft = InitialSize;
        }
    }

    /// <summary>
    /// An entry in a column's vertical list, tied to one Candidate and to the column header Head.
    /// </summary>
    public class DetailNode : Node
    {
        public DetailNode(Candidate c, Constraint h)
        {
            Candidate = c;
            Head = h;
            IsHead = false;
        }

        /// <summary>
        /// Leaves the node's own Up and Down in place, so Relink can reinsert it at the same spot.
        /// </summary>
        public void Unlink()
        {
            Up.Down = Down;
            Down.Up = Up;
            Head.Decrement();
        }

        public void Relink()
        {
            Up.Down = this;
            Down.Up = this;
            Head.Increment();
        }

        /// <summary>
        /// Appends the node at the bottom of its column, just above the header, and stamps it with
        /// r.
        /// </summary>
        public void Enable(int r)
        {
            RandomNumber = r;
            Head.Up.Down = this;
            Up = Head.Up;
            Head.Up = this;
            Down = Head;
            Head.Increment();
        }

        /// <summary>
        /// Unlike Unlink, this also points the node to itself, so it must come back through Enable
        /// rather than Relink.
        /// </summary>
        public void Disable()
        {
            Up.Down = Down;
            Down.Up = Up;
            Up = this;
            Down = this;
            Head.Decrement();
        }
    }
}
