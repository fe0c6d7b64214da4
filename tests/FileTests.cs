/*
 * Round-trip checks for saving, opening, copying and pasting. They are built around KnownPosition,
 * which mixes a given, a player's digit and a struck mark. Each text form must keep what it should
 * and drop the rest, and rejected text must leave the Puzzle untouched.
 */
using System;
using System.IO;
using System.Linq;
using Game;
using Xunit;

public class FileTests
{
    // Given 3 in cell 0, the player's 5 in cell 30, and 4 struck from cell 1.
    private static Puzzle KnownPosition()
    {
        var p = new Puzzle();
        p.Cells[0].SetDigit(3);
        p.SetMode(Mode.Play);
        p.Cells[30].SetDigit(5);
        p.Cells[1].Candidates[3].Toggle();
        return p;
    }

    [Fact]
    public void ASavedPuzzleOpensWithTheSameGivens()
    {
        // A generated level 1 puzzle, written to a temporary file and read into a fresh Puzzle,
        // must keep the same givens.
        var p = new Puzzle();
        p.FindRandomPuzzle(1);
        string file = Path.GetTempFileName();
        try
        {
            p.SaveToFile(file);
            var q = new Puzzle();
            Assert.True(q.OpenFromFile(file));
            Assert.Equal(p.CopyGivensToString(), q.CopyGivensToString());
            // After opening, every placed digit is a given.
            Assert.Equal(q.Cells.Count(c => c.Given > 0), q.DigitsPlaced);
            Assert.Equal(file, q.FileName);
        }
        finally
        {
            File.Delete(file);
        }
    }

    [Fact]
    public void PencilMarksAndTheSolutionCopyAndPasteBack()
    {
        Puzzle p = KnownPosition();
        string marks = p.CopyMarksToString();
        // The text starts with the header, then cell 0's given 3, then cell 1's marks: 124567 with
        // the struck 4 gone. The player's 5 appears as U5.
        Assert.StartsWith("HQV1GC3M12567M", marks);
        Assert.Contains("U5", marks);

        var q = new Puzzle();
        Assert.True(q.OpenFromString(marks, string.Empty));
        // Pasting turns the player's 5 into a given, so the copied marks differ only there.
        Assert.Equal(marks.Replace("U5", "C5"), q.CopyMarksToString());

        p.FindRandomPuzzle(2);
        string merged = p.CopyMergedToString();
        Assert.Equal(Puzzle.CellCount, merged.Length);
        for (int i = 0; i < Puzzle.CellCount; i++)
            Assert.Equal(p.Cells[i].Given > 0 ? (char)('0' + p.Cells[i].Given) : (char)('A' + p.Cells[i].Solution - 1), merged[i]);
    }

    [Fact]
    public void TheTextGridShowsTheGivensOnly()
    {
        string[] lines = KnownPosition().CopyGivensToTextGrid().Split(new[] { Environment.NewLine }, StringSplitOptions.None);
        // Nine rows at odd indexes, ten border lines at even indexes, and an empty entry after the
        // final line break.
        Assert.Equal(19 + 1, lines.Length);
        Assert.Equal("         / \\ / \\ / \\ / \\ / \\", lines[0]);
        Assert.Equal("        | 3 | . | . | . | . |", lines[1]);
        // The middle row holds cell 30, but its 5 was played, not given, so it prints as a dot.
        Assert.Equal("| . | . | . | . | . | . | . | . | . |", lines[9]);
        Assert.Equal("         \\ / \\ / \\ / \\ / \\ /", lines[18]);
    }

    [Fact]
    public void TextThatIsNotAPuzzleIsRefusedAndChangesNothing()
    {
        Puzzle p = KnownPosition();
        string before = p.CopyMarksToString();
        // Text that does not parse leaves the marks, the placed count and the file name as they
        // were.
        Assert.False(p.OpenFromString("G3000", "plain.txt"));
        Assert.Equal(before, p.CopyMarksToString());
        Assert.Equal(2, p.DigitsPlaced);
        Assert.Equal(string.Empty, p.FileName);
    }
}
