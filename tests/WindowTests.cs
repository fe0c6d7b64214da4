/*
 * Opens the main form and the about dialog and checks what they show. A nested subclass of
 * FormMain calls the protected key handler directly and reads items from the status strip. This
 * lets the first test type keys and watch the placed-digit count change. The second test reads the
 * version-check setting from the program assembly's configuration file and reads its informational
 * version.
 */
using System.Configuration;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Game;
using Xunit;

// These open forms: they need a display (xvfb-run in .ci/run).
public class WindowTests
{
    private class Window : FormMain
    {
        public void Press(Keys keys)
        {
            // ProcessCmdKey needs a Message by ref, so an empty one is passed, and the pressed key
            // travels in the keys argument.
            Message msg = default;
            ProcessCmdKey(ref msg, keys);
        }

        /// <summary>
        /// Item 0 shows the mode and item 1 shows placed over total, as the asserts read them.
        /// </summary>
        public string Status(int item) => Controls.OfType<StatusStrip>().Single().Items[item].Text;
    }

    [Fact]
    public void TheMainWindowPlacesTypedDigitsAndCountsThem()
    {
        using (var window = new Window())
        {
            Assert.Equal("RendaLio", window.Text);
            Assert.NotNull(window.Icon);
            Assert.NotNull(window.MainMenuStrip);
            Assert.Equal("Setup", window.Status(0));
            Assert.Equal("0/61", window.Status(1));

            // Digit keys from the top row and the keypad are mixed with arrow and Shift+Tab moves,
            // and the count is read after each group of presses.
            window.Press(Keys.D5);
            window.Press(Keys.Right);
            window.Press(Keys.NumPad5);
            Assert.Equal("1/61", window.Status(1));
            window.Press(Keys.D3);
            window.Press(Keys.Shift | Keys.Tab);
            window.Press(Keys.D4);
            Assert.Equal("2/61", window.Status(1));
        }
    }

    [Fact]
    public void TheAboutDialogOpensAndItsVersionCheckAddressIsASetting()
    {
        using (var about = new AboutRendaLio())
            Assert.NotNull(about.Icon);

        Assembly program = typeof(Puzzle).Assembly;
        // Opening the configuration by the assembly's path reads the program's own config file,
        // not the one of the test host.
        Configuration config = ConfigurationManager.OpenExeConfiguration(program.Location);
        // If the key were missing, Settings would return null and reading Value would throw.
        Assert.Equal("https://www.puzzle-site.example/versioncheck_rendalio.php?vn=", config.AppSettings.Settings["VersionCheckAddress"].Value);
        // The check sends and compares the plain version.
        Assert.Equal("1.0.0", program.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion);
    }
}
