/*
 * Tests, for one digit and a range of digits in a house, whether putting that digit in an empty
 * cell would leave the other digits of the range impossible to place. GetUnplacable marks the
 * needed digits. For each empty member that still has the digit as a candidate, it seeds the
 * shared state (MemberIndex, MissingCount, DigitPlaced) and calls the recursive CheckDigits.
 * CheckDigits backtracks over the other empty members, giving each at most one distinct available
 * candidate, and stops as soon as every needed digit has a place.
 */
using System;

namespace Game
{
    public class Gateway
    {
        public House House;
        private int[] DigitPlaced;
        private bool[] DigitNeeded;
        private int MissingCount;
        private int MemberIndex;
        public Gateway()
        {
            this.DigitPlaced = new int[9];
            this.DigitNeeded = new bool[9];
        }
        /// <summary>
        /// dx1, dx2 and dx3 are zero-based digit indexes, and the needed digits are dx2..dx3 except
        /// dx1. For example, dx1=2, dx2=1, dx3=4 needs indexes 1, 3 and 4, a count of 3. Returns
        /// the index of the first member for which no assignment covers them, or -1.
        /// </summary>
        public int GetUnplacable(int dx1, int dx2, int dx3)
        {
            int digitsNeeded = 0;
            for (int i = 0; i < 9; i++)
            {
                if (i >= dx2 && i <= dx3 && i != dx1)
                {
                    this.DigitNeeded[i] = true;
                    digitsNeeded++;
                }
                else
                {
                    this.DigitNeeded[i] = false;
                }
            }
            foreach (HouseMember member in this.House.Members)
            {
                if (member.Cell.Digit == 0 && member.Cell.Candidates[dx1].Available)
                {
                    this.MemberIndex = member.Index;
                    this.MissingCount = digitsNeeded;
                    for (int i = 0; i < 9; i++)
                    {
                        this.DigitPlaced[i] = 0;
                    }
                    this.DigitPlaced[dx1] = -1;
                    this.CheckDigits(0);
                    // A failed search undoes every decrement, so here MissingCount is still the
                    // full needed count.
                    if (this.MissingCount > 0)
                    {
                        return this.MemberIndex;
                    }
                }
            }
            return -1;
        }
        /// <summary>
        /// Members may be skipped, since the loop moves on after trying all candidates of member i.
        /// DigitPlaced entries of -1 mark digits already used, including dx1.
        /// </summary>
        private void CheckDigits(int sp)
        {
            for (int i = sp; i < this.House.Size; i++)
            {
                if (i != this.MemberIndex)
                {
                    HouseMember member = this.House.Members[i];
                    if (member.Cell.Digit == 0)
                    {
                        foreach (Candidate cd in member.Cell.Candidates)
                        {
                            if (cd.Available && this.DigitPlaced[cd.DigitIndex] == 0)
                            {
                                this.DigitPlaced[cd.DigitIndex] = -1;
                                if (this.DigitNeeded[cd.DigitIndex])
                                {
                                    this.MissingCount--;
                                }
                                if (this.MissingCount == 0)
                                {
                                    return;
                                }
                                this.CheckDigits(i + 1);
                                if (this.MissingCount == 0)
                                {
                                    return;
                                }
                                if (this.DigitNeeded[cd.DigitIndex])
                                {
                                    this.MissingCount++;
                                }
                                this.DigitPlaced[cd.DigitIndex] = 0;
                            }
                        }
                    }
                }
            }
        }
    }
}
