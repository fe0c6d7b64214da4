/*
 * Checks a new Puzzle's board: the neighbour links used by the arrow and Tab keys, hit testing of
 * clicks, and how placing a digit updates givens, counts, candidates and mode. Each test builds
 * its own Puzzle.
 */
using System.Linq;
using Game;
using Xunit;

// BitMask and the forms set up shared state on first use: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class BoardTests
{
    [Fact]
    public void ArrowsAndTabMoveToTheNeighbours()
    {
        var p = new Puzzle();
        Cell[] c = p.Cells;
        // Left from cell 0, the first of row 1, wraps to cell 4, the row's last. Up from the top
        // row wraps to cell 56 in the bottom row.
        Assert.Same(c[4], c[0].CellLeft);
        Assert.Same(c[1], c[0].CellRight);
        Assert.Same(c[5], c[0].CellDown);
        Assert.Same(c[56], c[0].CellUp);
        // Cells 26 and 34 are the two ends of the middle row; down and up from them land on the
        // ends of the neighbouring rows.
        Assert.Same(c[35], c[26].CellDown);
        Assert.Same(c[25], c[34].CellUp);
        // Tab order wraps from the last cell, 60, back to cell 0.
        Assert.Same(c[0], c[60].CellNext);
        Assert.Same(c[60], c[0].CellPrevious);

        var seen = new System.Collections.Generic.HashSet<Cell>();
        // Walks CellNext until a cell repeats. Each step must be undone by CellPrevious, and the
        // walk must meet CellCount distinct cells.
        for (Cell cell = c[0]; seen.Add(cell); cell = cell.CellNext)
            Assert.Same(cell, cell.CellNext.CellPrevious);
        Assert.Equal(Puzzle.CellCount, seen.Count);
    }

    [Fact]
    public void AClickHitsOnlyTheCellUnderIt()
    {
        var p = new Puzzle();
        int changes = 0;
        p.SelectedChanged += () => changes++;
        foreach (Cell cell in p.Cells)
        {
            // The centre of each cell's bounding box must hit that cell and no other.
            int x = cell.X + Puzzle.CellHalfWidth, y = cell.Y + Puzzle.CellFullHeight / 2;
            Assert.Equal(new[] { cell }, p.Cells.Where(other => other.IsHit(x, y)));
        }
        // A point one pixel inside the top-left corner of cell 0's box lies outside every cell's
        // shape.
        Assert.DoesNotContain(p.Cells, cell => cell.IsHit(p.Cells[0].X + 1, p.Cells[0].Y + 1));

        // Selecting the cell already selected raises no second SelectedChanged.
        p.SetSelected(p.Cells[30]);
        p.SetSelected(p.Cells[30]);
        Assert.Same(p.Cells[30], p.Selected);
        Assert.Equal(1, changes);
    }

    [Fact]
    public void ADigitInSetupIsAGivenAndTakesItsCandidateFromThePeers()
    {
        var p = new Puzzle();
        int counted = 0;
        p.PlacementCountChanged += () => counted++;
        // Before any SetMode, a placed digit becomes a given and raises one PlacementCountChanged.
        p.Cells[0].SetDigit(3);

        Assert.Equal(3, p.Cells[0].Given);
        Assert.Equal(1, p.DigitsPlaced);
        Assert.Equal(1, counted);
        Assert.Equal("3", p.Cells[0].CandidateString);
        Assert.All(p.Cells.Where(cell => p.Cells[0].PeerMask[cell.Index]), cell => Assert.False(cell.Candidates[2].Available));
        // Row 1 holds five digits in a run: with 3 in it, 8 and 9 cannot be there.
        Assert.Equal("124567", p.Cells[1].CandidateString);
        Assert.Equal(6, p.Cells[1].CandidatesLeft);
        // Cell 30 shares a house with cell 0, so it loses only the 3.
        Assert.Equal(8, p.Cells[30].CandidatesLeft);

        p.SetMode(Mode.Play);
        // In Play the same call records a player's digit: it is not a given, yet it still counts
        // as placed.
        p.Cells[30].SetDigit(5);
        Assert.Equal(0, p.Cells[30].Given);
        Assert.Equal(2, p.DigitsPlaced);
    }

    [Fact]
    public void TheLastDigitPlayedSolvesThePuzzle()
    {
        var solved = new Puzzle();
        solved.FindRandomSolution();
        // Drops the first five characters of the copied text, leaving one solution digit per cell.
        string grid = solved.CopyFilledToString().Substring(5);

        var p = new Puzzle();
        p.SetMode(Mode.Play);
        int modes = 0;
        p.ModeChanged += () => modes++;
        for (int i = 0; i < Puzzle.CellCount; i++)
        {
            Assert.Equal(Mode.Play, p.Mode);
            // Every digit of the solution must still be a candidate when its turn comes in index
            // order.
            int digit = grid[i] - '0';
            Assert.True(p.Cells[i].Candidates[digit - 1].Available);
            p.Cells[i].SetDigit(digit);
        }
        Assert.True(p.Solved);
        Assert.Equal(Mode.Solved, p.Mode);
        // ModeChanged fires once, when the last digit completes the board.
        Assert.Equal(1, modes);
    }
}
