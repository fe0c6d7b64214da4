/*
 * Stores a set of cell indices from 0 to Puzzle.CellMax as the low bits of one long, using static
 * single-bit (BitOn) and cleared-bit (BitOff) tables built by the first constructor call. The
 * indexer changes an instance in place, while And, Or, Xor, GetCopy and GetComplement return a new
 * instance and leave the operands unchanged. Enumeration yields the indices of set bits in
 * ascending order as boxed ints, through a nested enumerator holding its own BitOn table and a
 * copy of the bits.
 */
using System;

namespace Game
{

    public class BitMask : System.Collections.IEnumerable
    {
        /// <summary>
        /// Guards Initialize so it runs once; MaxValue is built by adding to its current value, so
        /// a second run would add the bits again.
        /// </summary>
        private static bool ClassInitialized = false;
        private static long[] BitOn = new long[Puzzle.CellCount];
        private static long[] BitOff = new long[Puzzle.CellCount];
        private static long MaxValue = 0L;
        private long Bits;

        /// <summary>
        /// Prints indices 0 to 60 as nine bracketed groups of 5, 6, 7, 8, 9, 8, 7, 6 and 5
        /// characters, '+' for a set index and '-' for a clear one, so an empty mask starts
        /// "(-----):(------):".
        /// </summary>
        public string RowText
        {
            get
            {
                string ss = "(";
                int i = 0;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 4);
                ss += "):(";
                i = 5;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 10);
                ss += "):(";
                i = 11;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 17);
                ss += "):(";
                i = 18;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 25);
                ss += "):(";
                i = 26;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 34);
                ss += "):(";
                i = 35;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 42);
                ss += "):(";
                i = 43;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 49);
                ss += "):(";
                i = 50;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 55);
                ss += "):(";
                i = 56;
                do
                {
                    if (this[i])
                        ss += "+";
                    else
                        ss += "-";
                    i++;
                }
                while (i <= 60);
                ss += ")";
                return ss;
            }
        }

        // Indexer declaration
        [System.Runtime.CompilerServices.IndexerName("Bit")]
        public bool this[int index]
        {
            get
            {
                return (Bits & BitOn[index]) > 0L;
            }

            set
            {
                if (value)
                {
                    Bits |= BitOn[index];
                }
                else
                {
                    // Clearing ANDs with BitOff, which has every in-range bit set except this one,
                    // so all other bits are kept.
                    Bits &= BitOff[index];
                }
            }
        }

        public bool IsEmpty
        {
            get
            {
                return Bits == 0L;
            }
        }

        public int Count
        {
            get
            {
                int count;
                // An empty mask returns at once; otherwise every index from 0 to CellMax is
                // tested, so the cost does not depend on how many bits are set.
                if (Bits == 0L)
                {
                    count = 0;
                }
                else
                {
                    count = 0;
                    int i = 0;
                    do
                    {
                        if ((Bits & BitOn[i]) > 0L)
                        {
                            count++;
                        }
                        i++;
                    }
                    while (i <= Puzzle.CellMax);
                }
                return count;
            }
        }

        /// <summary>
        /// BitOn[i] is 1 shifted left by i and MaxValue is their sum, so it has every in-range bit
        /// set, and BitOff[i] is MaxValue minus BitOn[i]. With three indices, for example, MaxValue
        /// is 7 (111) and BitOff[1] is 5 (101).
        /// </summary>
        private static void Initialize()
        {
            int i = 0;
            do
            {
                BitOn[i] = 1L << i;
                MaxValue += 1L << i;
                i++;
            }
            while (i <= Puzzle.CellMax);
            i = 0;
            do
            {
                BitOff[i] = MaxValue - BitOn[i];
                i++;
            }
            while (i <= Puzzle.CellMax);
            BitMask.ClassInitialized = true;
        }

        /// <summary>
        /// true starts with every in-range index set, false with none; each constructor builds the
        /// static tables first if they are not yet built.
        /// </summary>
        public BitMask(bool value)
        {
            if (!BitMask.ClassInitialized)
            {
                BitMask.Initialize();
            }
            if (value)
            {
                Bits = MaxValue;
            }
            else
            {
                Bits = 0L;
            }
        }

        /// <summary>
        /// Wraps raw bits as given; the combining methods pass results of operands that already lie
        /// within MaxValue.
        /// </summary>
        private BitMask(long value)
        {
            if (!BitMask.ClassInitialized)
            {
                BitMask.Initialize();
            }
            Bits = value;
        }

        public BitMask And(BitMask bm)
        {
            return new BitMask(Bits & bm.Bits);
        }

        public BitMask Or(BitMask bm)
        {
            return new BitMask(Bits | bm.Bits);
        }

        public BitMask Xor(BitMask bm)
        {
            return new BitMask(Bits ^ bm.Bits);
        }

        public BitMask GetCopy()
        {
            return new BitMask(Bits);
        }

        public BitMask GetComplement()
        {
            // XOR with MaxValue flips only in-range bits, so higher bits stay clear; with MaxValue
            // 7, for example, 5 (101) becomes 2 (010).
            return new BitMask(Bits ^ MaxValue);
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            // The enumerator gets a copy of Bits, since long is a value type, so setting indices
            // during a loop does not change what that loop yields.
            return new Enumerator(Bits);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private class Enumerator : System.Collections.IEnumerator
        {
            private static bool ClassInitialized = false;

            private static long[] BitOn = new long[Puzzle.CellCount];
            private long Value;
            private int Index;

            public object Current
            {
                get
                {
                    // This is the index of the last set bit found, and it is -1 before the first
                    // MoveNext or after Reset.
                    return Index;
                }
            }

            private static void Initialize()
            {
                int i = 0;
                do
                {
                    BitOn[i] = 1L << i;
                    i++;
                }
                while (i <= Puzzle.CellMax);
                BitMask.Enumerator.ClassInitialized = true;
            }

            public Enumerator(long value)
            {
                if (!BitMask.Enumerator.ClassInitialized)
                {
                    BitMask.Enumerator.Initialize();
                }
                Value = value;
                Index = -1;
            }

            public bool MoveNext()
            {
                // Moves past the previous index and scans upward to the next set bit, returning
                // false once Index reaches CellCount; later calls keep returning false until Reset
                // puts Index back to -1.
                Index++;
                while (Index < Puzzle.CellCount)
                {
                    if ((Value & BitOn[Index]) > 0L)
                    {
                        return true;
                    }
                    Index++;
                }
                return false;
            }

            bool System.Collections.IEnumerator.MoveNext()
            {
                // The explicit interface members only forward to the public ones.
                return MoveNext();
            }

            public void Reset()
            {
                Index = -1;
            }

            void System.Collections.IEnumerator.Reset()
            {
                Reset();
            }
        }
    }
}
