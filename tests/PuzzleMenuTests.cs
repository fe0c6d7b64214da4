/*
 * Checks that puzzles can be generated, validated, solved and restarted, using only the public
 * calls on Puzzle. Each test builds a fresh Puzzle and drives it through those calls. It then
 * checks the cells, the mode and the count of placed digits that result. Generation is checked by
 * copying the givens into a second Puzzle and validating that copy. Refused validation is checked
 * for leaving candidates and counts as they were.
 */
using System;
using System.Linq;
using Game;
using Xunit;

public class PuzzleMenuTests
{
    /// <summary>
    /// Records every candidate's Available flag in Candidates order, so two records can be compared
    /// item by item.
    /// </summary>
    private static bool[] Availability(Puzzle p) => p.Candidates.Select(c => c.Available).ToArray();

    [Fact]
    public void GeneratedPuzzlesHaveOneSolutionAtEachLevel()
    {
        var p = new Puzzle();
        for (int level = 1; level <= 3; level++)
        {
            p.FindRandomPuzzle(level);
            var q = new Puzzle();
            // The second puzzle gets only the givens, so the same solution in every cell (checked
            // below) shows that the givens alone decide it.
            q.OpenFromString(p.CopyGivensToString(), string.Empty);
            Assert.True(q.ValidatePuzzle());
            Assert.Equal(Mode.Setup, q.Mode);
            Assert.Equal(p.Cells.Count(c => c.Given > 0), q.DigitsPlaced);
            Assert.All(p.Cells, c => Assert.Equal(c.Solution, q.Cells[c.Index].Solution));
        }
    }

    [Fact]
    public void TheChosenSymmetryShowsInTheGivens()
    {
        var p = new Puzzle();
        foreach (SymmetryType type in Enum.GetValues(typeof(SymmetryType)))
        {
            p.SelectSymmetry(type);
            p.FindRandomPuzzle(3);
            // In a set, either every cell is given or none is, so Distinct over the given flags
            // leaves one value.
            Assert.All(p.Symmetry.Sets, set => Assert.Single(set.Cells.Select(c => c.Given > 0).Distinct()));
        }
        p.SelectSymmetry(SymmetryType.R180);
        p.FindRandomPuzzle(2);
        // Under R180, cell i pairs with cell CellMax - i, so cell 0 pairs with CellMax itself.
        Assert.All(p.Cells, c => Assert.Equal(c.Given > 0, p.Cells[Puzzle.CellMax - c.Index].Given > 0));
    }

    [Fact]
    public void PuzzlesWithoutOneSolutionAreRefusedAndLeftAsTheyWere()
    {
        var p = new Puzzle();
        // An empty puzzle does not have exactly one solution, so it is refused.
        Assert.False(p.ValidatePuzzle());

        Assert.True(p.OpenFromString("HQV1G5768404000703160006507013898003275660208147741603050346800009", string.Empty));
        Assert.False(p.ValidatePuzzle());

        p.Reset(false);
        p.Cells[0].SetDigit(3);
        p.Cells[30].SetDigit(5);
        p.Cells[40].Candidates[0].Toggle();
        // Taken before the call, so the asserts after it can show that a refused validation leaves
        // candidates and counts as they were.
        bool[] before = Availability(p);
        int[] left = p.Cells.Select(c => c.CandidatesLeft).ToArray();
        Assert.False(p.ValidatePuzzle());
        Assert.Equal(before, Availability(p));
        Assert.Equal(left, p.Cells.Select(c => c.CandidatesLeft));
        // Candidate index 2 is digit 3, so the removal of 3 from cell 1 after placing 3 in cell 0
        // still stands.
        Assert.False(p.Cells[1].Candidates[2].Available);
        Assert.Equal(Mode.Setup, p.Mode);
    }

    [Fact]
    public void ARandomSolutionFillsEveryHouseWithARun()
    {
        var p = new Puzzle();
        p.FindRandomSolution();
        Assert.Equal(Puzzle.CellCount, p.DigitsPlaced);
        Assert.Equal(Mode.Solved, p.Mode);
        foreach (House house in p.Houses)
        {
            int[] digits = house.Members.Select(m => m.Cell.Digit).OrderBy(d => d).ToArray();
            // The sorted digits must run on from the smallest; a size-4 house holding 5,3,6,4
            // sorts to 3,4,5,6, which equals Range(3, 4).
            Assert.Equal(Enumerable.Range(digits[0], house.Size), digits);
        }
    }

    [Fact]
    public void RestartKeepsTheGivensAndClearsThePlayersDigits()
    {
        var p = new Puzzle();
        p.FindRandomPuzzle(1);
        string givens = p.CopyGivensToString();
        int count = p.DigitsPlaced;
        p.SetMode(Mode.Play);
        Cell empty = p.Cells.First(c => c.Digit == 0);
        empty.SetDigit(empty.Solution);

        p.Restart();
        Assert.Equal(givens, p.CopyGivensToString());
        Assert.Equal(count, p.DigitsPlaced);
        Assert.Equal(0, empty.Digit);
        // Restart gives back the cleared cell's candidate for its solution digit.
        Assert.True(empty.Candidates[empty.Solution - 1].Available);
    }
}
