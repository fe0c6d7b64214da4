/*
 * Models one house of the puzzle: an ordered array of member cells, named as a row, incline or
 * decline, with one Unit per digit 1 to 9. The constructor derives from Size which digits exclude
 * which others and the index range of digits that must appear. Sizes 5 to 8 get exclusion tables,
 * and any other size keeps none. Reset restores those ranges. Cover and Uncover disable and
 * restore the excluded units for the search. SetRequired records a digit as required and narrows
 * the optional range, disabling units outside it when the puzzle's AutoRangeCheck is on.
 */
using System;

namespace Game
{
    public class House
    {
        public HouseType Type;
        public int Index;
        public int Number;
        public Puzzle Puzzle;
        public int Size;
        public BitMask Mask;
        public HouseMember[] Members;
        public Unit[] Units;
        public House NextSmaller;
        public House NextBigger;
        /// <summary>
        /// Indexed by digit index, with -1 for no exclusion. A value of 5 or more excludes units
        /// from that index up to 8, and a value from 0 to 4 excludes units 0 up to that index.
        /// </summary>
        public int[] PlacementDisables;
        /// <summary>
        /// Zero-based digit index range that must appear in the house; SetRequired only widens it.
        /// </summary>
        public int RqLo;
        public int RqHi;
        /// <summary>
        /// Digit index range still open to optional digits; SetRequired only narrows it.
        /// </summary>
        public int OptLo;
        public int OptHi;
        /// <summary>
        /// Size-derived starting values for RqLo and RqHi, copied back by Reset.
        /// </summary>
        public int RangeLoReset;
        public int RangeHiReset;
        /// <summary>
        /// Joins the type's word and the one-based Number, for example "Row 3"; any other type
        /// gives an empty name.
        /// </summary>
        public string Name
        {
            get
            {
                if (this.Type == HouseType.Row)
                {
                    return string.Concat(Language.Row, " ", this.Number);
                }
                else
                {
                    if (this.Type == HouseType.Asc)
                    {
                        return string.Concat(Language.Asc, " ", this.Number);
                    }
                    else
                    {
                        if (this.Type == HouseType.Des)
                        {
                            return string.Concat(Language.Des, " ", this.Number);
                        }
                        else
                        {
                            return string.Empty;
                        }
                    }
                }
            }
        }
        public House(HouseType t, int n, int s, Puzzle p)
        {
            this.Units = new Unit[9];
            this.PlacementDisables = new int[9];
            this.Type = t;
            this.Index = n;
            this.Number = n + 1;
            this.Puzzle = p;
            this.Size = s;
            this.Mask = new BitMask(false);
            this.NextSmaller = null;
            this.NextBigger = null;
            this.Members = new HouseMember[s];
            this.PlacementDisables[0] = -1;
            this.PlacementDisables[1] = -1;
            this.PlacementDisables[2] = -1;
            this.PlacementDisables[3] = -1;
            this.PlacementDisables[4] = -1;
            this.PlacementDisables[5] = -1;
            this.PlacementDisables[6] = -1;
            this.PlacementDisables[7] = -1;
            this.PlacementDisables[8] = -1;
            this.RangeLoReset = 0;
            this.RangeHiReset = 8;
            // For size 7, digit 1 (index 0) maps to 7, which excludes digits 8 and 9. Digit 9 maps
            // to 1, which excludes digits 1 and 2. Indexes 2 to 6 stay -1, and the same indexes
            // form the reset required range.
            switch (this.Size)
            {
                case 8:
                    {
                        this.PlacementDisables[0] = 8;
                        this.PlacementDisables[8] = 0;
                        this.RangeLoReset = 1;
                        this.RangeHiReset = 7;
                        break;
                    }
                case 7:
                    {
                        this.PlacementDisables[0] = 7;
                        this.PlacementDisables[1] = 8;
                        this.PlacementDisables[7] = 0;
                        this.PlacementDisables[8] = 1;
                        this.RangeLoReset = 2;
                        this.RangeHiReset = 6;
                        break;
                    }
                case 6:
                    {
                        this.PlacementDisables[0] = 6;
                        this.PlacementDisables[1] = 7;
                        this.PlacementDisables[2] = 8;
                        this.PlacementDisables[6] = 0;
                        this.PlacementDisables[7] = 1;
                        this.PlacementDisables[8] = 2;
                        this.RangeLoReset = 3;
                        this.RangeHiReset = 5;
                        break;
                    }
                case 5:
                    {
                        this.PlacementDisables[0] = 5;
                        this.PlacementDisables[1] = 6;
                        this.PlacementDisables[2] = 7;
                        this.PlacementDisables[3] = 8;
                        this.PlacementDisables[5] = 0;
                        this.PlacementDisables[6] = 1;
                        this.PlacementDisables[7] = 2;
                        this.PlacementDisables[8] = 3;
                        this.RangeLoReset = 4;
                        this.RangeHiReset = 4;
                        break;
                    }
            }
            for (int i = 0; i <= 8; i++)
            {
                this.Units[i] = new Unit(this, i + 1, s, p);
            }
        }
        /// <summary>
        /// Restores the required range from the size-derived reset values, opens the optional range
        /// to 0..8 and resets every unit.
        /// </summary>
        public void Reset()
        {
            this.RqLo = this.RangeLoReset;
            this.RqHi = this.RangeHiReset;
            this.OptLo = 0;
            this.OptHi = 8;
            for (int n = 0; n <= 8; n++)
            {
                this.Units[n].Reset();
            }
        }
        /// <summary>
        /// d is one-based. Nothing is excluded when the digit's own unit is mandatory; otherwise
        /// each unit in the digit's excluded range gets DisableDLX with id.
        /// </summary>
        public void Cover(int d, int id)
        {
            if (!this.Units[d - 1].IsMandatory)
            {
                if (this.PlacementDisables[d - 1] >= 5)
                {
                    for (int n = this.PlacementDisables[d - 1]; n <= 8; n++)
                    {
                        this.Units[n].DisableDLX(id);
                    }
                }
                else
                {
                    if (this.PlacementDisables[d - 1] >= 0)
                    {
                        int lim = this.PlacementDisables[d - 1];
                        for (int n = 0; n <= lim; n++)
                        {
                            this.Units[n].DisableDLX(id);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Uses the same tests as Cover but walks the range from the far end back, so units are
        /// re-enabled in the opposite order to Cover's disabling.
        /// </summary>
        public void Uncover(int d, int id)
        {
            if (!this.Units[d - 1].IsMandatory)
            {
                if (this.PlacementDisables[d - 1] >= 5)
                {
                    int lo = this.PlacementDisables[d - 1];
                    int hi = 8;
                    for (int n = hi; n >= lo; n--)
                    {
                        this.Units[n].EnableDLX(id);
                    }
                }
                else
                {
                    if (this.PlacementDisables[d - 1] >= 0)
                    {
                        for (int n = this.PlacementDisables[d - 1]; n >= 0; n--)
                        {
                            this.Units[n].EnableDLX(id);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// d is one-based, and place also marks the unit as placed. Besides widening RqLo/RqHi, the
        /// digit's exclusion pulls OptHi down or OptLo up, and units are disabled only when the
        /// range actually narrows.
        /// </summary>
        public void SetRequired(int d, bool place)
        {
            int digitIndex = d - 1;
            if (place)
            {
                this.Units[digitIndex].Placed = true;
            }
            if (digitIndex < this.RqLo)
            {
                this.RqLo = digitIndex;
            }
            if (digitIndex > this.RqHi)
            {
                this.RqHi = digitIndex;
            }
            int dis = this.PlacementDisables[digitIndex];
            if (dis >= 0)
            {
                if (dis > 4)
                {
                    // For size 7 and d=2, dis is 8, so OptHi drops from 8 to 7 and, with
                    // AutoRangeCheck on, unit 8 (digit 9) is disabled.
                    int opt = dis - 1;
                    if (opt < this.OptHi)
                    {
                        this.OptHi = opt;
                        if (this.Puzzle.AutoRangeCheck)
                        {
                            for (int i = dis; i <= 8; i++)
                            {
                                this.Units[i].Disable();
                            }
                        }
                    }
                }
                else
                {
                    // For size 7 and d=8, dis is 0, so OptLo rises from 0 to 1 and, with
                    // AutoRangeCheck on, unit 0 (digit 1) is disabled.
                    int opt = dis + 1;
                    if (opt > this.OptLo)
                    {
                        this.OptLo = opt;
                        if (this.Puzzle.AutoRangeCheck)
                        {
                            for (int i = 0; i <= dis; i++)
                            {
                                this.Units[i].Disable();
                            }
                        }
                    }
                }
            }
        }
    }
}
