/*
 * Represents one digit within one house, built on Constraint's candidate and cover handling. A
 * unit counts as required only when its Index lies between the house's RqLo and RqHi. The
 * hidden-single and conjugate-pair checks apply only to unplaced, required units. Separate methods
 * cover the unit for the DLX search under an ID and disable it by disabling its candidates.
 */
namespace Game;

using System;

public class Unit : Constraint
{
    public House House;
    public int Index;
    public int Digit;
    public bool Placed;
    public bool Enabled;

    public bool IsRequired
    {
        // Index is Digit - 1, so with RqLo 0 and RqHi 4, digits 1 to 5 are required.
        get => Index >= House.RqLo & Index <= House.RqHi;
    }


    public bool IsHiddenSingle
    {
        get
        {
            if (Placed | CandidatesLeft != 1 | !IsRequired)
            {
                return false;
            }
            else
                return true;
        }
    }

    public bool IsConjugatePair
    {
        get
        {
            if (Placed | CandidatesLeft != 2 | !IsRequired)
            {
                return false;
            }
            else
                return true;
        }
    }

    /// <summary>
    /// Scans candidates in index order over the house size; returns null when none is available.
    /// LastAvailable scans in reverse.
    /// </summary>
    public Candidate FirstAvailable
    {
        get
        {
            for (int i = 0; i < House.Size; i++)
            {
                if (Candidates[i].Available)
                {
                    return Candidates[i];
                }
            }

            return null;
        }
    }

    public Candidate LastAvailable
    {
        get
        {
            for (int i = House.Size - 1; i >= 0; i--)
            {
                if (Candidates[i].Available)
                {
                    return Candidates[i];
                }
            }

            return null;
        }
    }

    /// <summary>
    /// The base flag is true when d &gt;= 10 - s and d &lt;= s. For a house of size 7 that means
    /// digits 3 to 7; for size 9, every digit from 1 to 9.
    /// </summary>
    public Unit(House h, int d, int s, Puzzle p)
        : base(s, p, d >= 10 - s && !(d > s))
    {
        House = h;
        Digit = d;
        Index = d - 1;
    }

    public void Reset()
    {
        Enabled = true;
        Placed = false;
        ResetConstraint();
    }

    /// <summary>
    /// Covers only when the unit is not already covered, and records id so that only EnableDLX with
    /// the same id uncovers it. A unit covered some other way is left untouched.
    /// </summary>
    public void DisableDLX(int id)
    {
        if (!IsCovered)
        {
            IndirectCoverID = id;
            Cover();
        }
    }

    public void EnableDLX(int id)
    {
        if (IndirectCoverID == id)
        {
            Uncover();
            IndirectCoverID = 0;
        }
    }

    /// <summary>
    /// Acts once: later calls do nothing until Reset sets Enabled again. Only candidates that are
    /// still available get disabled.
    /// </summary>
    public void Disable()
    {
        if (Enabled)
        {
            Enabled = false;
            for (int i = 0; i < House.Size; i++)
            {
                if (Candidates[i].Available)
                {
                    Candidates[i].Disable();
                }
            }
        }
    }
}
