/*
 * Tests the hint engine. For each technique a small position is built by striking candidates or
 * placing digits, and GetStep must name the step in the same words whether it only hints or takes
 * it. A hint must change nothing, and a step must bring the change the position's check looks for.
 * Other tests cover the gateway count, boards with no step or already solved, and scoring.
 */
using System;
using System.Linq;
using Game;
using Xunit;

public class HintTests
{
    /// <summary>
    /// Digits are one based. Toggle flips the mark, so striking a digit already gone would bring it
    /// back.
    /// </summary>
    private static void Strike(Puzzle p, int cell, params int[] digits)
    {
        foreach (int digit in digits)
            p.Cells[cell].Candidates[digit - 1].Toggle();
    }

    // A position made for each technique, the step's text and what taking it changes.
    private static Puzzle Position(string technique, out string text, out Func<Puzzle, bool> taken)
    {
        var p = new Puzzle();
        switch (technique)
        {
            case "naked single":
                // Cell 30 keeps only 9 as a candidate.
                Strike(p, 30, 1, 2, 3, 4, 5, 6, 7, 8);
                text = "Naked single digit 9 in R5C5";
                taken = q => q.Cells[30].Digit == 9;
                break;
            case "hidden single":
                // Any run of five digits from 1 to 9 contains 5, so row 1 must hold it. With 5
                // struck from cells 0 to 3, only cell 4 can take it.
                for (int cell = 0; cell <= 3; cell++)
                    Strike(p, cell, 5);
                text = "Hidden single digit 5 in Row 1";
                taken = q => q.Cells[4].Digit == 5;
                break;
            case "range":
                // With 1 in row 1 the row's run is 1 to 5, so the step removes 9 from cell 1. The
                // check expects that 9 to be present before the step.
                p.Cells[0].SetDigit(1);
                Strike(p, 1, 9);
                text = "Range elimination for digit 9 in Row 1";
                taken = q => !q.Cells[1].Candidates[8].Available;
                break;
            case "triangulation":
                // With 5 struck from cells 1 to 3, row 1 needs 5 in cell 0 or cell 4. Cell 30
                // shares a house with both, so it loses 5 while cell 0 keeps it.
                for (int cell = 1; cell <= 3; cell++)
                    Strike(p, cell, 5);
                text = "Triangulation elimination for digit 5 in Row 1";
                taken = q => !q.Cells[30].Candidates[4].Available && q.Cells[0].Candidates[4].Available;
                break;
            case "naked pair":
                // Cells 26 and 27 of the middle row keep only 1 and 2, so the other seven cells,
                // 28 to 34, lose both.
                Strike(p, 26, 3, 4, 5, 6, 7, 8, 9);
                Strike(p, 27, 3, 4, 5, 6, 7, 8, 9);
                text = "Naked pair digits 1,2 in Row 5";
                taken = q => Enumerable.Range(28, 7).All(i => q.Cells[i].CandidateString == "3456789");
                break;
            default:
                // Set up from a marks text in the form CopyMarksToString produces.
                p.OpenFromString("HQV1GM1234689M4689M12389M2346U5C5C7M4689M2389M346M3489M1234689M3468M1234689U5M138M2346U7M3489U5M348M13489C2U7M34C6M234689M234689M234689U7M348M4689C5C1M3489M2368U7M2368C9M2368M68C4U5C5M2489C7M48M12489U3C6M234689M3468M234689M3468U5U7M1346U5M1346U2M34", string.Empty);
                text = "Unable to place a range including digit 9 in Row 1";
                taken = q => !q.Cells[0].Candidates[8].Available;
                break;
        }
        return p;
    }

    [Theory]
    [InlineData("naked single")]
    [InlineData("hidden single")]
    [InlineData("range")]
    [InlineData("triangulation")]
    [InlineData("naked pair")]
    [InlineData("gateway")]
    public void HintExplainsTheStepAndStepTakesIt(string technique)
    {
        Puzzle p = Position(technique, out string text, out Func<Puzzle, bool> taken);
        string before = p.CopyMarksToString();

        // A hint returns the text but leaves every mark as it was.
        Assert.Equal(text, p.GetStep(false));
        Assert.Equal(before, p.CopyMarksToString());
        Assert.False(taken(p));

        // Taking the step gives the same text and makes the check true.
        Assert.Equal(text, p.GetStep(true));
        Assert.True(taken(p));
    }

    [Fact]
    public void GatewayCountsTheDigitOfTheTestedCellAsSupplied()
    {
        // Digit 1 in the first cell of an empty row 1: the other four cells still supply 2 to 4.
        var gateway = new Gateway { House = new Puzzle().Rows[0] };
        Assert.Equal(-1, gateway.GetUnplacable(0, 0, 3));
    }

    [Fact]
    public void HintOnASolvedBoardOrWithNoStepSaysSo()
    {
        var p = new Puzzle();
        // An empty board offers no step.
        Assert.Equal(Language.NoMoreHints, p.GetStep(true));
        p.FindRandomSolution();
        // Once the board is solved, the answer is the solved text, not a step.
        Assert.Equal(Language.PuzzleSolved, p.GetStep(false));
    }

    [Fact]
    public void ScoreAddsTheStepsTakenOrGivesUp()
    {
        var p = new Puzzle();
        p.OpenFromString("HQV1G0000000000000000000000000009008130000000054302000064509000000", string.Empty);
        // Here the steps finish the board: the score is 41 and the puzzle ends solved.
        Assert.Equal(41, p.GetScore());
        Assert.True(p.Solved);

        p.OpenFromString("HQV1G0000000000000000000000000000000000000061000008030005007000000", string.Empty);
        // Here the steps run out: the score is 9999 and the board stays unsolved.
        Assert.Equal(9999, p.GetScore());
        Assert.False(p.Solved);
    }
}
