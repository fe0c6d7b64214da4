/*
 * Tests the pencil-mark side of Puzzle: the filter digit and how it wraps, which cells a filter
 * change marks for repainting, toggling a mark with the counts and masks behind it, and when a
 * candidate counts as required.
 */
using System.Drawing;
using System.Linq;
using Game;
using Xunit;

public class MarkerTests
{
    [Fact]
    public void FilterUpAndDownWrapBetweenOneAndNine()
    {
        var p = new Puzzle();
        // With no filter, down goes to 9. Up from 9 wraps to 1, and down from 1 wraps back to 9.
        p.FilterDigitDown();
        Assert.Equal(9, p.FilterDigit);
        p.FilterDigitUp();
        Assert.Equal(1, p.FilterDigit);
        p.FilterDigitDown();
        Assert.Equal(9, p.FilterDigit);
        p.SetFilterDigit(0);
        // After the filter is cleared with 0, up starts at 1.
        p.FilterDigitUp();
        Assert.Equal(1, p.FilterDigit);
    }

    [Fact]
    public void TheFilterRepaintsTheCellsWhereItsDigitIsACandidate()
    {
        var p = new Puzzle();
        p.Cells[0].SetDigit(3);
        p.Cells[30].SetDigit(4);
        // Painted into a bitmap, so the test needs no window.
        using (var bitmap = new Bitmap(470, 450))
        using (Graphics g = Graphics.FromImage(bitmap))
        {
            p.Paint(g);
            // Only cells with 3 as a candidate are marked changed.
            p.SetFilterDigit(3);
            Assert.Equal(p.Cells.Where(c => c.Candidates[2].Available), p.Cells.Where(c => c.Changed));

            // After the changed cells are painted, switching to 4 marks the cells that had 3
            // highlighted and those that now show 4.
            p.PaintChanged(g);
            p.SetFilterDigit(4);
            Assert.Equal(p.Cells.Where(c => c.Candidates[2].Available || c.Candidates[3].Available), p.Cells.Where(c => c.Changed));
        }
    }

    [Fact]
    public void AMarkToggledTwiceIsRestoredWithItsCounts()
    {
        var p = new Puzzle();
        Candidate five = p.Cells[30].Candidates[4];
        // One strike lowers the count in the cell and in its row, and clears digit 5's bit for
        // cell 30 in DigitMask.
        five.Toggle();
        Assert.False(five.Available);
        Assert.Equal(8, p.Cells[30].CandidatesLeft);
        Assert.Equal(8, five.RowUnit.CandidatesLeft);
        Assert.False(p.DigitMask[4][30]);

        // The second toggle restores all three.
        five.Toggle();
        Assert.True(five.Available);
        Assert.Equal(9, p.Cells[30].CandidatesLeft);
        Assert.Equal(9, five.RowUnit.CandidatesLeft);
        Assert.True(p.DigitMask[4][30]);
    }

    [Fact]
    public void ADigitIsRequiredWhereOneOfItsHousesMustHoldIt()
    {
        var p = new Puzzle();
        Cell cell = p.Cells[1];
        // Cell 1 lies in houses of 5, 6 and 8 cells: each holds 5, none must hold 1 or 9.
        Assert.True(cell.Candidates[4].IsRequired);
        // Houses of 5, 6 and 8 cells must hold 5, 4 to 6, and 2 to 8, since a run of eight is 1 to
        // 8 or 2 to 9. So 2 is required through the 8-cell house.
        Assert.True(cell.Candidates[1].IsRequired);
        Assert.False(cell.Candidates[0].IsRequired);
        Assert.False(cell.Candidates[8].IsRequired);
        // Cell 0 lies in a decline of 9 cells: every digit is required there.
        Assert.True(p.Cells[0].Candidates[0].IsRequired);

    }
}
