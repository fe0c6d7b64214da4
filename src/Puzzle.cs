/*
 * Models a hexagonal number-placement puzzle of 61 cells in 27 houses of 5 to 9 cells: nine rows
 * plus nine lines in each of two diagonal directions. It drives play, painting, hints, scoring,
 * generation and text storage for that board. The constructor wires the fixed board once, and
 * Reset and Restart then clear or restore per-game state. SetSelected, AddPlacement,
 * RemovePlacement and SetMode update shared fields and raise events for listeners. Generation and
 * uniqueness checks run an exact-cover search over the shared Root, Constraints and Candidates,
 * while hint methods each try one solving technique and are chained by GetStep and GetScore.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.IO;

namespace Game
{
    /// <summary>
    /// Painting works through each cell's Changed flag and PaintChanged, so any change that alters
    /// a cell's look must mark that cell Changed.
    /// </summary>
    public class Puzzle
    {
        /// <summary>
        /// The three event types carry no arguments; listeners read the new values back from this
        /// object.
        /// </summary>
        public delegate void SelectedChangedEventHandler();
        public delegate void PlacementCountChangedEventHandler();
        public delegate void ModeChangedEventHandler();
        
        /// <summary>
        /// Each event is raised only after the matching field has been updated, and only when a
        /// handler is attached, as every raise is preceded by a null check.
        /// </summary>
        public event SelectedChangedEventHandler SelectedChanged;
        public event PlacementCountChangedEventHandler PlacementCountChanged;
        public event ModeChangedEventHandler ModeChanged;

        /// <summary>
        /// 61 is the sum of the row sizes set in the constructor: 5+6+7+8+9+8+7+6+5. CellMax is the
        /// last valid index and serves as the inclusive bound of most loops.
        /// </summary>
        public const int CellCount = 61;
        public const int CellMax = CellCount - 1;

        /// <summary>
        /// Slot 0 of Constraints holds Root, and ValidatePuzzle, ResetDLX and FindRandomSolution
        /// reset every slot up to ConstraintCount, so all 305 must be filled before any of them
        /// runs. CandidateCount is 61 cells × 9 digits.
        /// </summary>
        public const int ConstraintCount = 305;
        public const int CandidateCount = 549;

        /// <summary>
        /// Pixel sizes for drawing a hexagonal cell, computed once by the static constructor from
        /// CellSide.
        /// </summary>
        public static int CellSide;
        public static int CellHalfWidth;
        public static int CellTipHeight;

        public static int CellWidth;
        public static int CellHeight;
        public static int CellFullHeight;

        /// <summary>
        /// Rows, Ascs and Dess each hold nine houses indexed 0–8. Houses holds the same objects in
        /// a fixed order: rows at 0–8, Ascs at 9–17 and Dess at 18–26.
        /// </summary>
        public House[] Rows;
        public House[] Ascs;
        public House[] Dess;
        public House[] Houses;
        /// <summary>
        /// One mask per digit, replaced with a new BitMask(true) on every Reset.
        /// </summary>
        public BitMask[] DigitMask;
        public Cell[] Cells;


        /// <summary>
        /// Root heads the circular list of constraints still uncovered. The search treats Root.Next
        /// being Root itself as every constraint satisfied.
        /// </summary>
        public Constraint Root;
        public Constraint[] Constraints;
        public Candidate[] Candidates;
        /// <summary>
        /// Never null after construction, since the constructor selects cell 0.
        /// </summary>
        public Cell Selected;
        public bool ShowMarkers;
        public bool AutoRangeCheck;
        /// <summary>
        /// 0 means no filter; 1–9 names the filtered digit, which SetFilterDigit uses minus one as
        /// a candidate index.
        /// </summary>
        public int FilterDigit;
        /// <summary>
        /// Kept by AddPlacement and RemovePlacement; reaching CellCount marks the puzzle Solved.
        /// </summary>
        public int DigitsPlaced;
        public bool Solved;
        /// <summary>
        /// Shared source of the constraint tie-break numbers and of the random clearing done by
        /// Symmetry during generation.
        /// </summary>
        public Random Random;
        public Symmetry Symmetry;
        public string FileName;
        /// <summary>
        /// Switched only by OpenFromString; Reset leaves it as it is.
        /// </summary>
        public bool KillerMode;
        public Mode Mode;
        public bool IsValidated;

        /// <summary>
        /// Search state shared across the recursion of FindRandomStep and ValidateStep. DoneDancing
        /// makes every level break out after undoing its covers. SaveFirstSolution decides whether
        /// ValidateStep uses CoverSaveSolution on its first path. SolutionCount counts complete
        /// covers, and StepCount sums the sizes of constraints chosen before the first solution.
        /// </summary>
        private bool DoneDancing;
        private bool SaveFirstSolution;
        private int SolutionCount;
        private int StepCount;


        /// <summary>
        /// Example: with CellSide 30, sin 60° × 30 ≈ 25.98 truncates to 25, and cos 60° × 30 gives
        /// 15. CellWidth is therefore 50, CellHeight is 45 (side plus one tip) and CellFullHeight
        /// is 60 (side plus both tips).
        /// </summary>
        static Puzzle()
        {
            Puzzle.CellSide = 30;

            Puzzle.CellHalfWidth = (int)(Math.Sin(Math.PI / 3.0) * Puzzle.CellSide);
            Puzzle.CellTipHeight = (int)(Math.Cos(Math.PI / 3.0) * Puzzle.CellSide);

            Puzzle.CellWidth = Puzzle.CellHalfWidth * 2;
            Puzzle.CellHeight = Puzzle.CellSide + Puzzle.CellTipHeight;
            Puzzle.CellFullHeight = Puzzle.CellSide + Puzzle.CellTipHeight * 2;
        }

        /// <summary>
        /// Builds the fixed board once: houses and their size links, the 61 cells with their three
        /// house memberships, neighbour sets and the flat candidate list. It then calls
        /// Reset(false) to start an empty setup.
        /// </summary>
        public Puzzle()
        {
            this.Rows = new House[9];
            this.Ascs = new House[9];
            this.Dess = new House[9];
            this.Houses = new House[27];
            this.DigitMask = new BitMask[9];
            this.Cells = new Cell[Puzzle.CellCount];
            this.Constraints = new Constraint[Puzzle.ConstraintCount];
            this.Candidates = new Candidate[Puzzle.CandidateCount];
            // Root goes into slot 0, so loops over Constraints reset it along with the rest.
            this.Root = new Constraint(this);
            this.Constraints[0] = Root;
            this.Random = new Random();
            this.Mode = Mode.Setup;

            #region Rows
            // The third argument is the house size. Sizes rise from 5 to 9 at index 4 and fall
            // back to 5, and both diagonal directions repeat the same pattern.
            this.Rows[0] = new House(HouseType.Row, 0, 5, this);
            this.Rows[1] = new House(HouseType.Row, 1, 6, this);
            this.Rows[2] = new House(HouseType.Row, 2, 7, this);
            this.Rows[3] = new House(HouseType.Row, 3, 8, this);
            this.Rows[4] = new House(HouseType.Row, 4, 9, this);
            this.Rows[5] = new House(HouseType.Row, 5, 8, this);
            this.Rows[6] = new House(HouseType.Row, 6, 7, this);
            this.Rows[7] = new House(HouseType.Row, 7, 6, this);
            this.Rows[8] = new House(HouseType.Row, 8, 5, this);
            #endregion

            #region Ascs
            this.Ascs[0] = new House(HouseType.Asc, 0, 5, this);
            this.Ascs[1] = new House(HouseType.Asc, 1, 6, this);
            this.Ascs[2] = new House(HouseType.Asc, 2, 7, this);
            this.Ascs[3] = new House(HouseType.Asc, 3, 8, this);
            this.Ascs[4] = new House(HouseType.Asc, 4, 9, this);
            this.Ascs[5] = new House(HouseType.Asc, 5, 8, this);
            this.Ascs[6] = new House(HouseType.Asc, 6, 7, this);
            this.Ascs[7] = new House(HouseType.Asc, 7, 6, this);
            this.Ascs[8] = new House(HouseType.Asc, 8, 5, this);
            #endregion

            #region Dess
            this.Dess[0] = new House(HouseType.Des, 0, 5, this);
            this.Dess[1] = new House(HouseType.Des, 1, 6, this);
            this.Dess[2] = new House(HouseType.Des, 2, 7, this);
            this.Dess[3] = new House(HouseType.Des, 3, 8, this);
            this.Dess[4] = new House(HouseType.Des, 4, 9, this);
            this.Dess[5] = new House(HouseType.Des, 5, 8, this);
            this.Dess[6] = new House(HouseType.Des, 6, 7, this);
            this.Dess[7] = new House(HouseType.Des, 7, 6, this);
            this.Dess[8] = new House(HouseType.Des, 8, 5, this);
            #endregion

            // This fixed order decides the order in which the hint methods scan houses, and so
            // which hint is found first.
            for (int i = 0; i <= 8; i++)
            {
                this.Houses[i] = this.Rows[i];
                this.Houses[i + 9] = this.Ascs[i];
                this.Houses[i + 18] = this.Dess[i];
            }

            #region Houses
            // NextBigger points one house toward the 9-cell middle and NextSmaller one house
            // toward the edge, in each direction. Index 4 has neither link, 3 and 5 have no
            // NextBigger, and 0 and 8 have no NextSmaller.
            this.Rows[0].NextBigger = this.Rows[1];
            this.Rows[1].NextBigger = this.Rows[2];
            this.Rows[2].NextBigger = this.Rows[3];
            this.Rows[8].NextBigger = this.Rows[7];
            this.Rows[7].NextBigger = this.Rows[6];
            this.Rows[6].NextBigger = this.Rows[5];

            this.Rows[1].NextSmaller = this.Rows[0];
            this.Rows[2].NextSmaller = this.Rows[1];
            this.Rows[3].NextSmaller = this.Rows[2];
            this.Rows[7].NextSmaller = this.Rows[8];
            this.Rows[6].NextSmaller = this.Rows[7];
            this.Rows[5].NextSmaller = this.Rows[6];

            this.Ascs[0].NextBigger = this.Ascs[1];
            this.Ascs[1].NextBigger = this.Ascs[2];
            this.Ascs[2].NextBigger = this.Ascs[3];
            this.Ascs[8].NextBigger = this.Ascs[7];
            this.Ascs[7].NextBigger = this.Ascs[6];
            this.Ascs[6].NextBigger = this.Ascs[5];

            this.Ascs[1].NextSmaller = this.Ascs[0];
            this.Ascs[2].NextSmaller = this.Ascs[1];
            this.Ascs[3].NextSmaller = this.Ascs[2];
            this.Ascs[7].NextSmaller = this.Ascs[8];
            this.Ascs[6].NextSmaller = this.Ascs[7];
            this.Ascs[5].NextSmaller = this.Ascs[6];

            this.Dess[0].NextBigger = this.Dess[1];
            this.Dess[1].NextBigger = this.Dess[2];
            this.Dess[2].NextBigger = this.Dess[3];
            this.Dess[8].NextBigger = this.Dess[7];
            this.Dess[7].NextBigger = this.Dess[6];
            this.Dess[6].NextBigger = this.Dess[5];

            this.Dess[1].NextSmaller = this.Dess[0];
            this.Dess[2].NextSmaller = this.Dess[1];
            this.Dess[3].NextSmaller = this.Dess[2];
            this.Dess[7].NextSmaller = this.Dess[8];
            this.Dess[6].NextSmaller = this.Dess[7];
            this.Dess[5].NextSmaller = this.Dess[6];
            #endregion

            #region Cells
            // Each call gives the cell index followed by its row, Asc and Des houses, each paired
            // with the cell's position in that house. Example: cell 30 is position 4 in Rows[4],
            // Ascs[4] and Dess[4]. Cell 0 is position 0 in Rows[0], Ascs[0] and Dess[4].
            this.Cells[0] = new Cell(this, 0, this.Rows[0], 0, this.Ascs[0], 0, this.Dess[4], 0);
            this.Cells[1] = new Cell(this, 1, this.Rows[0], 1, this.Ascs[1], 0, this.Dess[5], 0);
            this.Cells[2] = new Cell(this, 2, this.Rows[0], 2, this.Ascs[2], 0, this.Dess[6], 0);
            this.Cells[3] = new Cell(this, 3, this.Rows[0], 3, this.Ascs[3], 0, this.Dess[7], 0);
            this.Cells[4] = new Cell(this, 4, this.Rows[0], 4, this.Ascs[4], 0, this.Dess[8], 0);
            this.Cells[5] = new Cell(this, 5, this.Rows[1], 0, this.Ascs[0], 1, this.Dess[3], 0);
            this.Cells[6] = new Cell(this, 6, this.Rows[1], 1, this.Ascs[1], 1, this.Dess[4], 1);
            this.Cells[7] = new Cell(this, 7, this.Rows[1], 2, this.Ascs[2], 1, this.Dess[5], 1);
            this.Cells[8] = new Cell(this, 8, this.Rows[1], 3, this.Ascs[3], 1, this.Dess[6], 1);
            this.Cells[9] = new Cell(this, 9, this.Rows[1], 4, this.Ascs[4], 1, this.Dess[7], 1);
            this.Cells[10] = new Cell(this, 10, this.Rows[1], 5, this.Ascs[5], 0, this.Dess[8], 1);
            this.Cells[11] = new Cell(this, 11, this.Rows[2], 0, this.Ascs[0], 2, this.Dess[2], 0);
            this.Cells[12] = new Cell(this, 12, this.Rows[2], 1, this.Ascs[1], 2, this.Dess[3], 1);
            this.Cells[13] = new Cell(this, 13, this.Rows[2], 2, this.Ascs[2], 2, this.Dess[4], 2);
            this.Cells[14] = new Cell(this, 14, this.Rows[2], 3, this.Ascs[3], 2, this.Dess[5], 2);
            this.Cells[15] = new Cell(this, 15, this.Rows[2], 4, this.Ascs[4], 2, this.Dess[6], 2);
            this.Cells[16] = new Cell(this, 16, this.Rows[2], 5, this.Ascs[5], 1, this.Dess[7], 2);
            this.Cells[17] = new Cell(this, 17, this.Rows[2], 6, this.Ascs[6], 0, this.Dess[8], 2);
            this.Cells[18] = new Cell(this, 18, this.Rows[3], 0, this.Ascs[0], 3, this.Dess[1], 0);
            this.Cells[19] = new Cell(this, 19, this.Rows[3], 1, this.Ascs[1], 3, this.Dess[2], 1);
            this.Cells[20] = new Cell(this, 20, this.Rows[3], 2, this.Ascs[2], 3, this.Dess[3], 2);
            this.Cells[21] = new Cell(this, 21, this.Rows[3], 3, this.Ascs[3], 3, this.Dess[4], 3);
            this.Cells[22] = new Cell(this, 22, this.Rows[3], 4, this.Ascs[4], 3, this.Dess[5], 3);
            this.Cells[23] = new Cell(this, 23, this.Rows[3], 5, this.Ascs[5], 2, this.Dess[6], 3);
            this.Cells[24] = new Cell(this, 24, this.Rows[3], 6, this.Ascs[6], 1, this.Dess[7], 3);
            this.Cells[25] = new Cell(this, 25, this.Rows[3], 7, this.Ascs[7], 0, this.Dess[8], 3);
            this.Cells[26] = new Cell(this, 26, this.Rows[4], 0, this.Ascs[0], 4, this.Dess[0], 0);
            this.Cells[27] = new Cell(this, 27, this.Rows[4], 1, this.Ascs[1], 4, this.Dess[1], 1);
            this.Cells[28] = new Cell(this, 28, this.Rows[4], 2, this.Ascs[2], 4, this.Dess[2], 2);
            this.Cells[29] = new Cell(this, 29, this.Rows[4], 3, this.Ascs[3], 4, this.Dess[3], 3);
            this.Cells[30] = new Cell(this, 30, this.Rows[4], 4, this.Ascs[4], 4, this.Dess[4], 4);
            this.Cells[31] = new Cell(this, 31, this.Rows[4], 5, this.Ascs[5], 3, this.Dess[5], 4);
            this.Cells[32] = new Cell(this, 32, this.Rows[4], 6, this.Ascs[6], 2, this.Dess[6], 4);
            this.Cells[33] = new Cell(this, 33, this.Rows[4], 7, this.Ascs[7], 1, this.Dess[7], 4);
            this.Cells[34] = new Cell(this, 34, this.Rows[4], 8, this.Ascs[8], 0, this.Dess[8], 4);
            this.Cells[35] = new Cell(this, 35, this.Rows[5], 0, this.Ascs[1], 5, this.Dess[0], 1);
            this.Cells[36] = new Cell(this, 36, this.Rows[5], 1, this.Ascs[2], 5, this.Dess[1], 2);
            this.Cells[37] = new Cell(this, 37, this.Rows[5], 2, this.Ascs[3], 5, this.Dess[2], 3);
            this.Cells[38] = new Cell(this, 38, this.Rows[5], 3, this.Ascs[4], 5, this.Dess[3], 4);
            this.Cells[39] = new Cell(this, 39, this.Rows[5], 4, this.Ascs[5], 4, this.Dess[4], 5);
            this.Cells[40] = new Cell(this, 40, this.Rows[5], 5, this.Ascs[6], 3, this.Dess[5], 5);
            this.Cells[41] = new Cell(this, 41, this.Rows[5], 6, this.Ascs[7], 2, this.Dess[6], 5);
            this.Cells[42] = new Cell(this, 42, this.Rows[5], 7, this.Ascs[8], 1, this.Dess[7], 5);
            this.Cells[43] = new Cell(this, 43, this.Rows[6], 0, this.Ascs[2], 6, this.Dess[0], 2);
            this.Cells[44] = new Cell(this, 44, this.Rows[6], 1, this.Ascs[3], 6, this.Dess[1], 3);
            this.Cells[45] = new Cell(this, 45, this.Rows[6], 2, this.Ascs[4], 6, this.Dess[2], 4);
            this.Cells[46] = new Cell(this, 46, this.Rows[6], 3, this.Ascs[5], 5, this.Dess[3], 5);
            this.Cells[47] = new Cell(this, 47, this.Rows[6], 4, this.Ascs[6], 4, this.Dess[4], 6);
            this.Cells[48] = new Cell(this, 48, this.Rows[6], 5, this.Ascs[7], 3, this.Dess[5], 6);
            this.Cells[49] = new Cell(this, 49, this.Rows[6], 6, this.Ascs[8], 2, this.Dess[6], 6);
            this.Cells[50] = new Cell(this, 50, this.Rows[7], 0, this.Ascs[3], 7, this.Dess[0], 3);
            this.Cells[51] = new Cell(this, 51, this.Rows[7], 1, this.Ascs[4], 7, this.Dess[1], 4);
            this.Cells[52] = new Cell(this, 52, this.Rows[7], 2, this.Ascs[5], 6, this.Dess[2], 5);
            this.Cells[53] = new Cell(this, 53, this.Rows[7], 3, this.Ascs[6], 5, this.Dess[3], 6);
            this.Cells[54] = new Cell(this, 54, this.Rows[7], 4, this.Ascs[7], 4, this.Dess[4], 7);
            this.Cells[55] = new Cell(this, 55, this.Rows[7], 5, this.Ascs[8], 3, this.Dess[5], 7);
            this.Cells[56] = new Cell(this, 56, this.Rows[8], 0, this.Ascs[4], 8, this.Dess[0], 4);
            this.Cells[57] = new Cell(this, 57, this.Rows[8], 1, this.Ascs[5], 7, this.Dess[1], 5);
            this.Cells[58] = new Cell(this, 58, this.Rows[8], 2, this.Ascs[6], 6, this.Dess[2], 6);
            this.Cells[59] = new Cell(this, 59, this.Rows[8], 3, this.Ascs[7], 5, this.Dess[3], 7);
            this.Cells[60] = new Cell(this, 60, this.Rows[8], 4, this.Ascs[8], 4, this.Dess[4], 8);
            this.Selected = this.Cells[0];

            // SetNeighbours runs in its own pass, after every cell has been created with its
            // houses. Candidates are flattened at cell × 9 + digit − 1; for example, cell 12's
            // candidate for 7 lands at Candidates[114].
            for (int i = 0; i <= Puzzle.CellMax; i++)
            {
                this.Cells[i].SetNeighbours();
                for (int j = 0; j <= 8; j++)
                    this.Candidates[i * 9 + j] = this.Cells[i].Candidates[j];
            }
            #endregion

            // Starts with no symmetry; SelectSymmetry replaces it later.
            this.Symmetry = new Symmetry(SymmetryType.None, this);

            this.AutoRangeCheck = true;

            // Reset also raises PlacementCountChanged, but no handler can be attached yet inside
            // the constructor.
            this.Reset(false);

        }

        /// <summary>
        /// Clears per-game state for a fresh setup, passing fromDLX straight on to each Cell.Reset;
        /// Restart passes true. Houses are reset before cells, then the flags below. KillerMode,
        /// Symmetry, AutoRangeCheck and Random keep their values.
        /// </summary>
        public void Reset(bool fromDLX)
        {
            #region DigitMask
            for (int i = 0; i <= 8; i++)
                this.DigitMask[i] = new BitMask(true);
            #endregion

            #region Reset
            for (int i = 0; i <= 26; i++)
                this.Houses[i].Reset();

            for (int i = 0; i <= Puzzle.CellMax; i++)
                this.Cells[i].Reset(fromDLX);
            #endregion

            this.ShowMarkers = false;
            this.FilterDigit = 0;
            this.DigitsPlaced = 0;
            this.Solved = false;
            // Reset clears FileName, and so does Restart, since it calls Reset.
            this.FileName = string.Empty;
            this.Mode = Mode.Setup;
            this.IsValidated = false;

            // Raised on every Reset, so listeners see DigitsPlaced back at 0.
            if (this.PlacementCountChanged != null)
                this.PlacementCountChanged();
        }

        /// <summary>
        /// Returns the current puzzle to its start. Reset(true) clears play state, which also sets
        /// Mode to Setup and IsValidated to false. SetGiven then runs on every cell to apply its
        /// Given again. ValidatePuzzle and FindRandomPuzzle call this after a successful search.
        /// </summary>
        public void Restart()
        {
            this.Reset(true);

            #region Restart
            for (int i = 0; i <= Puzzle.CellMax; i++)
                this.Cells[i].SetGiven();
            #endregion
        }

        /// <summary>
        /// Only cells with Digit 0 are marked for repaint; filled cells are left alone.
        /// </summary>
        public void ToggleMarkers()
        {
            this.ShowMarkers = !this.ShowMarkers;
            for (int i = 0; i <= Puzzle.CellMax; i++)
                if (this.Cells[i].Digit == 0)
                    this.Cells[i].Changed = true;
        }

        /// <summary>
        /// Steps backward and wraps: both 0 and 1 go to 9. FilterDigitUp wraps 9 to 1 and takes 0
        /// to 1.
        /// </summary>
        public void FilterDigitDown()
        {
            if (this.FilterDigit <= 1)
                this.SetFilterDigit(9);
            else
                this.SetFilterDigit(this.FilterDigit - 1);
        }

        public void FilterDigitUp()
        {
            if (this.FilterDigit == 9)
                this.SetFilterDigit(1);
            else
                this.SetFilterDigit(this.FilterDigit + 1);

        }

        /// <summary>
        /// Marks for repaint only the cells that still allow the old or the new filter digit.
        /// Example: switching from 3 to 5 marks cells allowing 3 or 5, and switching to 0 marks
        /// only cells allowing 3. d must be 0–9, since d − 1 indexes the candidate array.
        /// </summary>
        public void SetFilterDigit(int d)
        {
            if (d == this.FilterDigit)
                return;

            for (int i = 0; i <= Puzzle.CellMax; i++)
            {
                if (this.FilterDigit > 0)
                {
                    if (d > 0)
                    {
                        if ((this.Cells[i].Candidates[this.FilterDigit - 1].Available || this.Cells[i].Candidates[d - 1].Available))
                            this.Cells[i].Changed = true;
                    }
                    else if (this.Cells[i].Candidates[this.FilterDigit - 1].Available)
                        this.Cells[i].Changed = true;
                }
                else if (d > 0)
                {
                    if (this.Cells[i].Candidates[d - 1].Available)
                        this.Cells[i].Changed = true;
                }
            }

            // Assigned only after the loop, because the loop reads the old value.
            this.FilterDigit = d;

        }

        /// <summary>
        /// Repaints every cell, passing true to Cell.Paint; PaintChanged does the same for changed
        /// cells only.
        /// </summary>
        public void Paint(Graphics g)
        {
            for (int i = 0; i <= Puzzle.CellMax; i++)
                this.Cells[i].Paint(g, true);
        }

        /// <summary>
        /// c must not be null because it is dereferenced. Choosing the already selected cell
        /// returns at once and raises no event.
        /// </summary>
        public void SetSelected(Cell c)
        {
            if (this.Selected == c)
                return;

            if (this.Selected != null)
                this.Selected.Changed = true;

            this.Selected = c;
            c.Changed = true;

            if (this.SelectedChanged != null)
                this.SelectedChanged();
        }

        public void PaintChanged(Graphics g)
        {
            for (int i = 0; i <= Puzzle.CellMax; i++)
                if (this.Cells[i].Changed)
                    this.Cells[i].Paint(g, true);
        }

        /// <summary>
        /// Entering Solved clears markers and the digit filter without marking cells; AddPlacement
        /// marks every cell right after. The event fires even when m equals the current mode.
        /// </summary>
        public void SetMode(Mode m)
        {
            this.Mode = m;

            if (m == Mode.Solved)
            {
                this.ShowMarkers = false;
                this.FilterDigit = 0;
            }

            if (this.ModeChanged != null)
                this.ModeChanged();
        }

        /// <summary>
        /// At 61 placements the puzzle becomes Solved and every cell is marked for repaint.
        /// GetScore's loop ends only once Solved is set here.
        /// </summary>
        public void AddPlacement()
        {
            this.DigitsPlaced++;
            if (this.PlacementCountChanged != null)
                this.PlacementCountChanged();

            if (this.DigitsPlaced == Puzzle.CellCount)
            {
                this.Solved = true;
                this.SetMode(Mode.Solved);
                for (int i = 0; i <= Puzzle.CellMax; i++)
                    this.Cells[i].Changed = true;
            }
        }

        /// <summary>
        /// Removing any placement from a solved board drops back to Play mode; otherwise only the
        /// count changes and the event fires.
        /// </summary>
        public void RemovePlacement()
        {
            this.DigitsPlaced--;
            if (this.PlacementCountChanged != null)
                this.PlacementCountChanged();

            if (this.Solved)
            {
                this.Solved = false;
                this.SetMode(Mode.Play);
                for (int i = 0; i <= Puzzle.CellMax; i++)
                    this.Cells[i].Changed = true;
            }
        }

        /// <summary>
        /// Checks that the givens admit exactly one solution. Every constraint gets a fresh random
        /// number and every candidate is reset. Each given cell then has its other eight digits
        /// disabled, so the search must use the givens. ValidateStep stops at a second solution, so
        /// SolutionCount ends at 0, 1 or 2. Example: an empty board has many solutions, so this
        /// returns false.
        /// </summary>
        public bool ValidatePuzzle()
        {
            for (int i = 0; i <= Puzzle.ConstraintCount - 1; i++)
                this.Constraints[i].ResetDLX(this.Random.Next());

            for (int i = 0; i <= Puzzle.CandidateCount - 1; i++)
                this.Candidates[i].ResetDLX();

            #region Create appropriate constraints for given digits
            for (int i = 0; i <= Puzzle.CellMax; i++)
                if (this.Cells[i].Given > 0)
                {
                    for (int j = 1; j <= 9; j++)
                        if (j != this.Cells[i].Given)
                            this.Cells[i].Candidates[j - 1].DisableDLX();
                }
            #endregion

            this.DoneDancing = false;
            this.SolutionCount = 0;
            this.StepCount = 0;
            // While no solution has been found yet, this makes ValidateStep use CoverSaveSolution
            // instead of Cover.
            this.SaveFirstSolution = true;
            this.ValidateStep();
            // Cleared before the result is known, so a failed check never keeps the flag from an
            // earlier success.
            this.IsValidated = false;

            if (this.SolutionCount != 1)
                return false;

            // Restart clears IsValidated through Reset, so the flag is set true only after it.
            this.Restart();
            this.IsValidated = true;
            return true;
        }

        /// <summary>
        /// Same reset as at the start of ValidatePuzzle, with new tie-break numbers for all
        /// constraints and every candidate reset; each search starts from it.
        /// </summary>
        private void ResetDLX()
        {
            for (int i = 0; i < Puzzle.ConstraintCount; i++)
                this.Constraints[i].ResetDLX(this.Random.Next());

            for (int i = 0; i < Puzzle.CandidateCount; i++)
                this.Candidates[i].ResetDLX();
        }

        /// <summary>
        /// Makes every cell's Solution its Given and sets CanClear on each.
        /// </summary>
        private void CopySolutionToGivens()
        {
            for (int i = 0; i < Puzzle.CellCount; i++)
            {
                this.Cells[i].Given = this.Cells[i].Solution;
                this.Cells[i].CanClear = true;
            }
        }

        /// <summary>
        /// Example: a cell with Given 4 has g = 3, so the candidates for 1–3 and 5–9 are disabled
        /// and only 4 remains in the search. Cells with Given 0 get g = −1 and are skipped.
        /// </summary>
        private void DisableCandidatesInCellsWithGiven()
        {
            for (int i = 0; i < Puzzle.CellCount; i++)
            {
                int g = this.Cells[i].Given - 1;
                if (g >= 0)
                {
                    for (int x = 0; x < 9; x++)
                        if (x != g)
                            this.Cells[i].Candidates[x].DisableDLX();
                }
            }
        }

        /// <summary>
        /// Generates a puzzle. A random full grid becomes 61 givens, then symmetric sets of givens
        /// are cleared at random and put back whenever the puzzle stops being unique or, for levels
        /// 1 and 2, needs too much search. Nothing changes if the first search does not end with
        /// one solution. Levels other than 1 and 2 apply only the uniqueness test.
        /// </summary>
        public void FindRandomPuzzle(int level)
        {
            this.ResetDLX();

            // FindRandomStep ignores this flag and always uses CoverSaveSolution; it is set false
            // so the trial searches below use plain Cover.
            this.SaveFirstSolution = false;

            this.DoneDancing = false;
            this.SolutionCount = 0;
            this.FindRandomStep();
            if (this.SolutionCount == 1)
            {
                this.CopySolutionToGivens();

                
                // The budget starts at the cell count and is passed by reference. The loop ends
                // only once ClearRandomSetGivens has brought it to zero.
                int availableKills = Puzzle.CellCount;
                while (availableKills != 0)
                {                    
                    SymmetrySet setClear = this.Symmetry.ClearRandomSetGivens(this.Random, ref availableKills);

                    // Each trial searches afresh, with random numbers redrawn and candidates reset
                    // before the current givens are applied.
                    this.ResetDLX();

                    //Disable all candidates in each cell that has a given digit. Because the puzzle
                    //may be be solved already, the DLX might accept too many givens.
                    this.DisableCandidatesInCellsWithGiven();

                    this.DoneDancing = false;
                    this.SolutionCount = 0;
                    this.StepCount = 0;
                    this.ValidateStep();

                    //This is the back track to make sure the resulting puzzle follows the desired
                    //human-solving techniques.
                    if (this.SolutionCount == 1)
                        switch (level)
                        {
                            // StepCount sums the size of each constraint chosen before the first
                            // solution, so it stays low when most choices are forced. Level 1
                            // rejects a trial above 61 and level 2 above 63. Rejection is written
                            // as SolutionCount 2 so it shares the restore path below. Example: a
                            // unique trial with StepCount 62 is kept at level 2 but undone at
                            // level 1.
                            case 1:                         
                                if(StepCount > Puzzle.CellCount)
                                    this.SolutionCount = 2;
                                break;
                            case 2:
                                if(StepCount > 63)
                                    this.SolutionCount = 2;
                                break;
                        }
                    
                    // Restores exactly the cells this trial cleared, copying each Given back from
                    // its Solution.
                    if (this.SolutionCount > 1)
                    {
                        
                        //Set givens back to the solution       
                        for (int g = 0; g < setClear.Cells.Length; g++)
                            setClear.Cells[g].Given = setClear.Cells[g].Solution;
                    
                    }
                }

                // Applies the final givens and clears play state; IsValidated comes after because
                // Reset inside Restart clears it.
                this.Restart();
                this.IsValidated = true;
            }
        }

        /// <summary>
        /// Searches for one random full grid and, only if one is found, calls SetSolution on every
        /// cell.
        /// </summary>
        public void FindRandomSolution()
        {
            for (int i = 0; i <= Puzzle.ConstraintCount - 1; i++)
                this.Constraints[i].ResetDLX(this.Random.Next());

            for (int i = 0; i <= Puzzle.CandidateCount - 1; i++)
                this.Candidates[i].ResetDLX();

            this.DoneDancing = false;
            this.SolutionCount = 0;
            this.FindRandomStep();
            if (this.SolutionCount == 1)
            {
                for (int i = 0; i <= Puzzle.CellMax; i++)
                    this.Cells[i].SetSolution();
            }

        }

        /// <summary>
        /// Depth-first exact-cover search that stops at its first complete cover. It picks the
        /// constraint with the fewest options left and breaks ties by the larger RandomNumber,
        /// which ResetDLX redraws, so each call can yield a different grid. Each option covers
        /// three peer constraints besides the chosen one before recursing. Uncovering runs in exact
        /// reverse order, which the linked lists need to restore themselves.
        /// </summary>
        private void FindRandomStep()
        {
            // Root linked to itself means no constraint is left uncovered, so the current choices
            // form a full grid.
            if (this.Root.Next.IsRoot)
            {
                this.DoneDancing = true;
                this.SolutionCount++;
            }
            else
            {
                Constraint b = this.Root.Next;
                for (Constraint c = b.Next; !c.IsRoot; c = c.Next)
                    if (c.Size < b.Size)
                        b = c;
                    else if (c.Size == b.Size & c.RandomNumber > b.RandomNumber)
                        b = c;

                b.Cover();
                // Each node under the chosen constraint is one candidate to try; the loop ends
                // back at the head.
                for (Node e = b.Down; !e.IsHead; e = e.Down)
                {
                    e.Peer1.Head.Cover();
                    e.Peer2.Head.Cover();
                    e.Peer3.Head.Cover();
                    // Unlike ValidateStep, this search uses CoverSaveSolution at every level.
                    e.Candidate.CoverSaveSolution();

                    FindRandomStep();

                    e.Candidate.Uncover();
                    e.Peer3.Head.Uncover();
                    e.Peer2.Head.Uncover();
                    e.Peer1.Head.Uncover();

                    // DoneDancing is checked only after the undo steps above, so every level
                    // restores its covers before returning.
                    if (this.DoneDancing)
                        break;
                }
                b.Uncover();
            }
        }

        /// <summary>
        /// Same search as FindRandomStep, but ties keep the first constraint found, and it counts
        /// solutions up to two. A second full cover sets DoneDancing and unwinds every level, while
        /// a single one lets the search try every branch. Example: a puzzle with exactly one
        /// solution explores the whole tree and ends with SolutionCount 1.
        /// </summary>
        private void ValidateStep()
        {
            if (this.Root.Next.IsRoot)
            {
                this.SolutionCount++;
                this.DoneDancing = this.SolutionCount > 1;
            }
            else
            {
                Constraint b = this.Root.Next;
                for (Constraint c = b.Next; !c.IsRoot; c = c.Next)
                    if (c.Size < b.Size)
                        b = c;


                // Grows only until the first solution, each chosen constraint adding its option
                // count. Example: three forced picks of size 1 and one of size 2 add 5. A size-0
                // constraint adds nothing, and its branch ends at once with no options.
                if (this.SolutionCount == 0) this.StepCount += b.Size;

                b.Cover();
                for (Node e = b.Down; !e.IsHead; e = e.Down)
                {
                    e.Peer1.Head.Cover();
                    e.Peer2.Head.Cover();
                    e.Peer3.Head.Cover();

                    // Only the path to the first solution can use CoverSaveSolution, and only when
                    // SaveFirstSolution is set; every later path uses Cover.
                    if (this.SaveFirstSolution & this.SolutionCount == 0)
                        e.Candidate.CoverSaveSolution();
                    else
                        e.Candidate.Cover();

                    ValidateStep();

                    e.Candidate.Uncover();
                    e.Peer3.Head.Uncover();
                    e.Peer2.Head.Uncover();
                    e.Peer1.Head.Uncover();

                    if (this.DoneDancing)
                        break;
                }
                b.Uncover();
            }
        }

        /// <summary>
        /// Rates difficulty by solving the board in place with the hint methods, always taking the
        /// first technique that applies. Here hidden singles are tried before naked singles, unlike
        /// GetStep. Costs are 0, 1, 4, 8, 16 and 32 in the order tried. A board where nothing
        /// applies returns 9999. Example: 40 naked singles and one naked pair score 56. The board
        /// and selection are changed by this call.
        /// </summary>
        public int GetScore()
        {
            int result = 0;
            while (!this.Solved)
            {
                string line = null;
                if (this.GetHiddenSingle(true, ref line))
                {
                }
                else if (this.GetNakedSingle(true, ref line))
                    result++;

                else if (this.GetRangeReduction(true, ref line))
                    result += 4;

                else if (this.GetTriangulation(true, ref line))
                    result += 8;

                else if (this.GetNakedPair(true, ref line))
                    result += 16;

                else if (this.GetGateway(true, ref line))
                    result += 32;

                else
                    return 9999;
            }
            return result;
        }

        /// <summary>
        /// Returns the text of the first hint that applies, in the order naked single, hidden
        /// single, range reduction, triangulation, naked pair, gateway. With execute false, digits
        /// and candidates stay as they are, though the selection may still move. Solved boards and
        /// dead ends return fixed language strings.
        /// </summary>
        public string GetStep(bool execute)
        {
            if (this.Solved)
                return Language.PuzzleSolved;

            string reply = null;

            if (this.GetNakedSingle(execute, ref reply))
                return reply;

            else if (this.GetHiddenSingle(execute, ref reply))
                return reply;

            else if (this.GetRangeReduction(execute, ref reply))
                return reply;

            else if (this.GetTriangulation(execute, ref reply))
                return reply;

            else if (this.GetNakedPair(execute, ref reply))
                return reply;

            else if (this.GetGateway(execute, ref reply))
                return reply;

            return Language.NoMoreHints;
        }

        /// <summary>
        /// Takes the first empty cell, in index order, with exactly one candidate left.
        /// </summary>
        private bool GetNakedSingle(bool execute, ref string reply)
        {
            foreach (Cell cell in this.Cells)
                if (cell.CandidatesLeft == 1 & cell.Digit == 0)
                {
                    reply = Language.Substitute(Language.NakedSingle, new object[] { cell.LastCandidate(), cell.Name });
                    if (execute)
                        cell.PlaceLastCandidate();

                    this.SetSelected(cell);
                    return true;
                }
            return false;
        }

        /// <summary>
        /// The first unit flagged IsHiddenSingle wins, and the cell of its FirstAvailable candidate
        /// gets the unit's digit.
        /// </summary>
        private bool GetHiddenSingle(bool execute, ref string reply)
        {
            foreach (House house in this.Houses)
                foreach (Unit unit in house.Units)
                    if (unit.IsHiddenSingle)
                    {
                        Candidate first = unit.FirstAvailable;
                        if (execute)
                            first.Cell.SetDigit(unit.Digit);

                        reply = Language.Substitute(Language.HiddenSingle, new object[] { unit.Digit, house.Name });
                        this.SetSelected(first.Cell);
                        return true;
                    }
            return false;
        }

        /// <summary>
        /// Checks digit indices 0–3 below house.OptLo and 8 down to 5 above house.OptHi. For the
        /// first one whose unit still has candidates, it disables all of them. Example: OptLo 2
        /// with a candidate for 1 left hits i = 0 and reports digit 1. Index 4, digit 5, is never
        /// checked, and this method does not move the selection.
        /// </summary>
        private bool GetRangeReduction(bool execute, ref string reply)
        {
            foreach (House house in this.Houses)
            {
                for (int i = 0; i <= 3; i++)
                {
                    if (i < house.OptLo && house.Units[i].CandidatesLeft > 0)
                    {
                        if (execute)
                        {
                            Candidate[] cand = house.Units[i].Candidates;
                            foreach (Candidate candidate in cand)
                                candidate.Disable();
                        }
                        reply = Language.Substitute(Language.RangeReduction, new object[] { i + 1, house.Name });
                        return true;
                    }
                }
                for (int i = 8; i >= 5; i--)
                {
                    if (i > house.OptHi && house.Units[i].CandidatesLeft > 0)
                    {
                        if (execute)
                        {
                            Candidate[] cand = house.Units[i].Candidates;
                            foreach (Candidate candidate in cand)
                                candidate.Disable();
                        }
                        reply = Language.Substitute(Language.RangeReduction, new object[] { i + 1, house.Name });
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// For a digit whose unit in a house is flagged IsConjugatePair, it removes that digit from
        /// cells outside the house that are peers of both remaining cells. The mask ANDs both peer
        /// masks with the complement of the house mask. All available hits are handled in one call,
        /// and the reply and selection end on the last one.
        /// </summary>
        private bool GetTriangulation(bool execute, ref string reply)
        {
            foreach (House house in this.Houses)
            {
                for (int digit = 1; digit <= 9; digit++)
                {
                    if (house.Units[digit - 1].IsConjugatePair)
                    {
                        Candidate firstAvailable = house.Units[digit - 1].FirstAvailable;
                        Candidate lastAvailable = house.Units[digit - 1].LastAvailable;
                        BitMask bitMask = firstAvailable.Cell.PeerMask.And(lastAvailable.Cell.PeerMask).And(house.Mask.GetComplement());
                        bool result = false;
                        if (bitMask.Count > 0)
                        {
                            foreach (int index in bitMask)
                            {
                                Candidate candidate = this.Cells[index].Candidates[digit - 1];
                                if (candidate.Available)
                                {
                                    if (execute)
                                        candidate.Disable();

                                    reply = Language.Substitute(Language.Triangulation, new object[] { digit, house.Name });
                                    this.SetSelected(candidate.Cell);
                                    result = true;
                                }
                            }
                            if (result)
                                return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Finds two cells in a house with the same two candidates, matched by CandidateString. It
        /// removes both digits from every other member, handling all affected members for the first
        /// pair that changes anything. Skipping the pair compares houseMember.Index with the
        /// positions i and j, so each member's Index must equal its place in Members.
        /// </summary>
        private bool GetNakedPair(bool execute, ref string reply)
        {
            foreach (House house in this.Houses)
                for (int i = 0; i <= house.Size - 2; i++)
                    if (house.Members[i].Cell.CandidatesLeft == 2)
                        for (int j = i + 1; j <= house.Size - 1; j++)
                            if (house.Members[j].Cell.CandidatesLeft == 2 && house.Members[i].Cell.CandidateString == house.Members[j].Cell.CandidateString)
                            {
                                int firstDigit = house.Members[i].Cell.GetAvailableDigit(1);
                                int secondDigit = house.Members[i].Cell.GetAvailableDigit(2);
                                bool result = false;
                                foreach (HouseMember houseMember in house.Members)
                                    if (houseMember.Index != i && houseMember.Index != j && (houseMember.Cell.Candidates[firstDigit - 1].Available || houseMember.Cell.Candidates[secondDigit - 1].Available))
                                    {
                                        if (execute)
                                        {
                                            houseMember.Cell.Candidates[firstDigit - 1].Disable();
                                            houseMember.Cell.Candidates[secondDigit - 1].Disable();

                                            if (!house.Units[firstDigit - 1].IsRequired)
                                                house.SetRequired(firstDigit, false);
                                            if (!house.Units[secondDigit - 1].IsRequired)
                                                house.SetRequired(secondDigit, false);
                                        }
                                        reply = Language.Substitute(Language.NakedPair, new object[] { firstDigit, secondDigit, house.Name });
                                        this.SetSelected(houseMember.Cell);
                                        result = true;
                                    }

                                if (result)
                                    return true;
                            }
            return false;
        }

        /// <summary>
        /// Reuses one Gateway, pointing it at each house in turn. On the low side, digit index i
        /// from 0 to RqLo − 2 is tested with bounds i + 1 and RqLo − 1. On the high side, i runs
        /// from 8 down to RqHi + 2 with bounds RqHi + 1 and i − 1. A non-negative result names the
        /// member whose candidate is removed. Example: RqLo 3 tests (0, 1, 2) and (1, 2, 2).
        /// </summary>
        private bool GetGateway(bool execute, ref string reply)
        {
            var gateway = new Gateway();
            foreach (House house in this.Houses)
            {
                gateway.House = house;
                for (int i = 0; i <= gateway.House.RqLo - 2; i++)
                {
                    int j = gateway.GetUnplacable(i, i + 1, gateway.House.RqLo - 1);
                    if (j >= 0)
                    {
                        Candidate item = gateway.House.Members[j].Cell.Candidates[i];
                        if (execute)
                            item.Disable();
                        reply = Language.Substitute(Language.GatewayReduction, new object[] { item.Digit, gateway.House.Name });

                        this.SetSelected(item.Cell);
                        return true;
                    }
                }
                for (int i = 8; i >= gateway.House.RqHi + 2; i--)
                {
                    int j = gateway.GetUnplacable(i, gateway.House.RqHi + 1, i - 1);
                    if (j >= 0)
                    {
                        Candidate item = gateway.House.Members[j].Cell.Candidates[i];
                        if (execute)
                            item.Disable();
                        reply = Language.Substitute(Language.GatewayReduction,new object[] { item.Digit, gateway.House.Name });

                        this.SetSelected(item.Cell);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds a new Symmetry only on a type change, so picking the current type keeps the
        /// existing object.
        /// </summary>
        public void SelectSymmetry(SymmetryType t)
        {
            if (this.Symmetry.Type != t)
                this.Symmetry = new Symmetry(t, this);
        }

        /// <summary>
        /// Writes the header "HQV1G" then one character per cell, 0 for empty. Sixty-one
        /// single-digit Givens make a 66-character string that OpenFromString reads back as givens.
        /// </summary>
        public string CopyGivensToString()
        {
            string text = "HQV1G";
            for (int i = 0; i <= Puzzle.CellMax; i++)
                text += this.Cells[i].Given.ToString();
            return text;
        }

        /// <summary>
        /// Has no header, so OpenFromString would reject it. Givens appear as digits and other
        /// cells as letters for their solution, 1 as A through 9 as I; a Solution of 0 yields "0".
        /// Example: an empty cell whose solution is 3 becomes "C".
        /// </summary>
        public string CopyMergedToString()
        {
            string text = "";
            for (int i = 0; i <= Puzzle.CellMax; i++)
                if (this.Cells[i].Given != 0)
                    text += this.Cells[i].Given.ToString();
                else
                    text += "0ABCDEFGHI".Substring(this.Cells[i].Solution, 1);
            return text;
        }

        /// <summary>
        /// Same layout as CopyGivensToString, but uses each cell's current Digit.
        /// </summary>
        public string CopyFilledToString()
        {
            string text = "HQV1G";
            for (int i = 0; i <= Puzzle.CellMax; i++)
                text += this.Cells[i].Digit.ToString();
            return text;
        }

        /// <summary>
        /// Each cell becomes C plus its given, U plus a placed digit, or M plus its candidate
        /// string. OpenFromString reads C back as a given, U as a placed digit and M as a candidate
        /// list. Example: a given 7 then a placed 2 write "C7U2".
        /// </summary>
        public string CopyMarksToString()
        {
            string text = "HQV1G";
            for (int i = 0; i <= Puzzle.CellMax; i++)
                if (this.Cells[i].Given > 0)
                    text = text + "C" + this.Cells[i].Given.ToString();
                else if (this.Cells[i].Digit > 0)
                    text = text + "U" + this.Cells[i].Digit.ToString();
                else
                    text = text + "M" + this.Cells[i].CandidateString;

            return text;
        }

        /// <summary>
        /// Draws the givens as ASCII hexagons, with a dot for each empty cell. Rows 0–4 get a line
        /// of tops above and rows 4–8 a line of bottoms below, so row 4 gets both. Each line is
        /// indented two spaces per cell fewer than nine: row 0, with 5 cells, gets 8 spaces.
        /// </summary>
        public string CopyGivensToTextGrid()
        {
            string text = string.Empty;
            for (int i = 0; i <= 8; i++)
            {
                if (i <= 4)
                {
                    if (i != 4)
                        text += new string(' ', 2 * (9 - this.Rows[i].Size));

                    for (int j = 1; j <= this.Rows[i].Size; j++)
                        text += " / \\";

                    text += Environment.NewLine;
                }

                if (i != 4)
                    text += new string(' ', 2 * (9 - this.Rows[i].Size));

                for (int j = 0; j <= this.Rows[i].Size - 1; j++)

                    if (this.Rows[i].Members[j].Cell.Given > 0)
                        text = text + "| " + this.Rows[i].Members[j].Cell.Given.ToString() + " ";
                    else
                        text += "| . ";                
                
                text += "|";

                if (i >= 4)
                {
                    text += Environment.NewLine;

                    if (i != 4)
                        text += new string(' ', 2 * (9 - this.Rows[i].Size));

                    for (int j = 1; j <= this.Rows[i].Size; j++)
                        text += " \\ /";
                }
                text += Environment.NewLine;
            }
            return text;
        }

        /// <summary>
        /// Returns false and changes nothing when the header is missing. Otherwise it clears the
        /// board with Reset(false) and walks characters from index 4. Letters switch mode, digits
        /// act according to the mode, and characters not in the switch are skipped. G turns
        /// KillerMode off and K turns it on; otherwise it keeps its last value.
        /// </summary>
        public bool OpenFromString(string data, string fn)
        {
            if (!data.StartsWith("HQV1"))
                return false;

            this.Reset(false);
            int cellIndex = -1;
            bool inMarks = false;
            bool inSum = false;
            bool inCage = false;
            bool inGivens = false;
            int sum = 0;
            int cage = 0;
            for (int i = 4; i <= data.Length - 1; i++)
            {
                // Once the last cell has its entry, what would start another one is past the board.
                if (cellIndex == Puzzle.CellMax && (data[i] == 'M' || this.KillerMode && (data[i] == 'S' || data[i] == 'C') || data[i] >= '0' && data[i] <= '9' && !inMarks && !inSum && !inCage))
                    break;
                switch (data[i])
                {
                    case 'G':
                        this.KillerMode = false;
                        inGivens = true;
                        break;
                    case 'K':
                        this.KillerMode = true;
                        break;
                    // Moves to the next cell and disables all nine candidates; the digits that
                    // follow re-enable only the listed ones.
                    case 'M':
                        cellIndex++;
                        inMarks = true;
                        inCage = false;
                        inSum = false;
                        inGivens = false;
                        for (int j = 0; j <= 8; j++)
                            this.Cells[cellIndex].Candidates[j].Disable();
                        break;
                    // In killer mode S and C each start the next cell and collect a number digit
                    // by digit into sum or cage. Outside killer mode S is ignored, and C switches
                    // to givens without moving the cell.
                    case 'S':
                        if (this.KillerMode)
                        {
                            inMarks = false;
                            inCage = false;
                            inSum = true;
                            inGivens = false;
                            sum = 0;
                            cellIndex++;
                            cage = cellIndex;
                        }
                        break;
                    case 'C':
                        if (this.KillerMode)
                        {
                            inMarks = false;
                            inCage = true;
                            inSum = false;
                            cage = 0;
                            cellIndex++;
                        }
                        else
                        {
                            inMarks = false;
                            inGivens = true;
                        }
                        break;
                    // Ends marks and givens mode, so the next digit is placed as a user digit in
                    // the next cell.
                    case 'U':
                        inMarks = false;
                        inGivens = false;
                        break;
                    // Outside a number or marks, 0 just skips one cell, leaving it empty.
                    case '0':
                        if (inSum)
                            sum *= 10;
                        else if (inCage)
                            cage *= 10;
                        else if (!inMarks)
                            cellIndex++;
                        break;
                    case '1':
                    case '2':
                    case '3':
                    case '4':
                    case '5':
                    case '6':
                    case '7':
                    case '8':
                    case '9':
                        {
                            // Example: "HQV1G305" sets Given 3 in cell 0, skips cell 1 and sets
                            // Given 5 in cell 2. After U instead of G, the same digits would go
                            // through SetDigit.
                            int digit = int.Parse(data[i].ToString());
                            if (inMarks)
                            {
                                this.Cells[cellIndex].Candidates[digit - 1].Enable();
                            }
                            else if (inSum)
                            {
                                sum = sum * 10 + digit;
                            }
                            else if (inCage)
                            {
                                cage = cage * 10 + digit;
                            }
                            else
                            {
                                cellIndex++;
                                if (inGivens)
                                {
                                    this.Cells[cellIndex].Given = digit;
                                    this.Cells[cellIndex].SetGiven();
                                }
                                else
                                {
                                    this.Cells[cellIndex].SetDigit(digit);
                                }
                            }
                            break;
                        }
                }
            }
            // FileName is set only when parsing succeeds.
            this.FileName = fn;
            return true;
        }

        /// <summary>
        /// Reads the whole file as text and parses it, keeping the path as FileName on success.
        /// Errors opening the file are thrown to the caller.
        /// </summary>
        public bool OpenFromFile(string fn)
        {
            StreamReader streamReader = new StreamReader(fn);
            string data = streamReader.ReadToEnd();
            streamReader.Close();
            return this.OpenFromString(data, fn);
        }

        /// <summary>
        /// Writes only the givens, in the CopyGivensToString format, so placed digits and marks are
        /// lost. Any existing file is overwritten, and the path becomes FileName.
        /// </summary>
        public void SaveToFile(string fn)
        {
            StreamWriter streamWriter = new StreamWriter(fn);
            streamWriter.WriteLine(this.CopyGivensToString());
            streamWriter.Close();
            this.FileName = fn;
        }
    }
}
