/*
 * Runs the main window of the digit puzzle. It builds the menus, the status strip and a panel of
 * nine LEDs, then turns clicks, keys and menu choices into calls on one Puzzle held in _puzzle.
 * The Puzzle owns the board and raises SelectedChanged, PlacementCountChanged and ModeChanged,
 * which the form answers by redrawing or by refreshing the status labels. Small edits repaint only
 * the changed cells through PaintChanged. Loading, generating or restarting goes through
 * ShowBoard, which redraws everything. The Puzzle must exist before InitializeComponent runs,
 * because the Edit menu binds its copy methods there.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Game
{

    public class FormMain : Form
    {

        // Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // Base disposal sits in finally, so the form's own resources are released even if
            // disposing the component container throws.
            try
            {
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Builds every control in one pass with layout suspended, so the sizes and positions below
        /// take effect together at the ResumeLayout and PerformLayout calls at the end. Copy items
        /// carry in Tag a delegate bound to this Puzzle instance. Generate items carry the boxed
        /// level 1, 2 or 3, and Symmetry items carry their SymmetryType, with None checked at the
        /// start. The click handlers read these Tags back, so a changed Tag type breaks their
        /// casts.
        /// </summary>
        private void InitializeComponent()
        {
            _menuStrip = new MenuStrip();
            _menuFile = new ToolStripMenuItem();
            _menuEdit = new ToolStripMenuItem();
            _menuPuzzle = new ToolStripMenuItem();
            _menuPuzzleGenerate = new ToolStripMenuItem();
            _menuPuzzleSymmetry = new ToolStripMenuItem();
            _menuHint = new ToolStripMenuItem();
            _menuView = new ToolStripMenuItem();
            _menuViewMarkers = new ToolStripMenuItem();
            _menuHelp = new ToolStripMenuItem();
            _menuHelpAbout = new ToolStripMenuItem();
            _panelLeds = new Panel();
            _statusStrip = new StatusStrip();
            _statusMode = new ToolStripStatusLabel();
            _statusCount = new ToolStripStatusLabel();
            _statusMessage = new ToolStripStatusLabel();
            _menuStrip.SuspendLayout();
            _statusStrip.SuspendLayout();
            SuspendLayout();
            // 
            // MenuStrip
            // 
            _menuStrip.Items.AddRange(new ToolStripItem[] { _menuFile, _menuEdit, _menuPuzzle, _menuHint, _menuView, _menuHelp });
            _menuStrip.Location = new Point(0, 0);
            _menuStrip.Name = "_menuStrip";
            _menuStrip.Size = new Size(462, 24);
            _menuStrip.TabIndex = 0;
            // 
            // MenuFile
            // 
            _menuFile.DropDownItems.AddRange(new ToolStripItem[] {
                new ToolStripMenuItem("&New", null, MenuFileNew_Click),
                new ToolStripMenuItem("&Open...", null, MenuFileOpen_Click),
                new ToolStripMenuItem("&Save...", null, MenuFileSave_Click),
                new ToolStripSeparator(),
                new ToolStripMenuItem("E&xit", null, MenuFileExit_Click) });
            _menuFile.Name = "_menuFile";
            _menuFile.Text = "&File";
            // 
            // MenuEdit
            // 
            _menuEdit.DropDownItems.AddRange(new ToolStripItem[] {
                new ToolStripMenuItem("Copy &givens", null, MenuEditCopy_Click) { Tag = new Func<string>(_puzzle.CopyGivensToString) },
                new ToolStripMenuItem("Copy givens with &solution", null, MenuEditCopy_Click) { Tag = new Func<string>(_puzzle.CopyMergedToString) },
                new ToolStripMenuItem("Copy &filled", null, MenuEditCopy_Click) { Tag = new Func<string>(_puzzle.CopyFilledToString) },
                new ToolStripMenuItem("Copy pencil &marks", null, MenuEditCopy_Click) { Tag = new Func<string>(_puzzle.CopyMarksToString) },
                new ToolStripMenuItem("Copy givens as &text grid", null, MenuEditCopy_Click) { Tag = new Func<string>(_puzzle.CopyGivensToTextGrid) },
                new ToolStripSeparator(),
                new ToolStripMenuItem("&Paste", null, MenuEditPaste_Click) });
            _menuEdit.Name = "_menuEdit";
            _menuEdit.Text = "&Edit";
            // 
            // MenuPuzzle
            // 
            _menuPuzzle.DropDownItems.AddRange(new ToolStripItem[] {
                new ToolStripMenuItem("&Validate", null, MenuPuzzleValidate_Click),
                _menuPuzzleGenerate,
                _menuPuzzleSymmetry,
                new ToolStripMenuItem("Random &solution", null, MenuPuzzleRandomSolution_Click),
                new ToolStripMenuItem("&Restart", null, MenuPuzzleRestart_Click) });
            _menuPuzzle.Name = "_menuPuzzle";
            _menuPuzzle.Text = "&Puzzle";
            // 
            // MenuPuzzleGenerate
            // 
            for (int level = 1; level <= 3; level++)
                _menuPuzzleGenerate.DropDownItems.Add(new ToolStripMenuItem("Level &" + level, null, MenuPuzzleGenerate_Click) { Tag = level });
            _menuPuzzleGenerate.Name = "_menuPuzzleGenerate";
            _menuPuzzleGenerate.Text = "&Generate";
            // 
            // MenuPuzzleSymmetry
            // 
            foreach (SymmetryType type in Enum.GetValues(typeof(SymmetryType)))
                _menuPuzzleSymmetry.DropDownItems.Add(new ToolStripMenuItem(type.ToString(), null, MenuPuzzleSymmetry_Click) { Tag = type, Checked = type == SymmetryType.None });
            _menuPuzzleSymmetry.Name = "_menuPuzzleSymmetry";
            _menuPuzzleSymmetry.Text = "S&ymmetry";
            // 
            // MenuHint
            // 
            _menuHint.DropDownItems.AddRange(new ToolStripItem[] {
                new ToolStripMenuItem("&Hint", null, MenuHintHint_Click),
                new ToolStripMenuItem("&Step", null, MenuHintStep_Click),
                new ToolStripMenuItem("S&core", null, MenuHintScore_Click) });
            _menuHint.Name = "_menuHint";
            _menuHint.Text = "H&int";
            // 
            // MenuView
            // 
            _menuView.DropDownItems.AddRange(new ToolStripItem[] { _menuViewMarkers });
            _menuView.Name = "_menuView";
            _menuView.Text = "&View";
            _menuView.DropDownOpening += new EventHandler(MenuView_DropDownOpening);
            // 
            // MenuViewMarkers
            // 
            _menuViewMarkers.Name = "_menuViewMarkers";
            _menuViewMarkers.Text = "Show &markers";
            _menuViewMarkers.Click += new EventHandler(MenuViewMarkers_Click);
            // 
            // MenuHelp
            // 
            _menuHelp.DropDownItems.AddRange(new ToolStripItem[] { _menuHelpAbout });
            _menuHelp.Name = "_menuHelp";
            _menuHelp.Text = "&Help";
            // 
            // MenuHelpAbout
            // 
            _menuHelpAbout.Name = "_menuHelpAbout";
            _menuHelpAbout.Text = "&About RendaLio...";
            _menuHelpAbout.Click += new EventHandler(MenuHelpAbout_Click);
            // 
            // PanelLeds
            // 
            _panelLeds.Location = new Point(145, 451);
            _panelLeds.Name = "_panelLeds";
            _panelLeds.Size = new Size(171, 24);
            _panelLeds.TabIndex = 2;
            _panelLeds.Paint += new PaintEventHandler(PanelLeds_Paint);
            // 
            // StatusStrip
            // 
            _statusStrip.Items.AddRange(new ToolStripItem[] { _statusMode, _statusCount, _statusMessage });
            _statusStrip.Location = new Point(0, 478);
            _statusStrip.Name = "_statusStrip";
            _statusStrip.Size = new Size(462, 22);
            _statusStrip.SizingGrip = false;
            _statusStrip.TabIndex = 1;
            // 
            // StatusMode
            // 
            _statusMode.Name = "_statusMode";
            // 
            // StatusCount
            // 
            _statusCount.Name = "_statusCount";
            // 
            // StatusMessage
            // 
            _statusMessage.Name = "_statusMessage";
            _statusMessage.Spring = true;
            _statusMessage.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // FormMain
            // 
            ClientSize = new Size(462, 500);
            DoubleBuffered = true;
            Controls.Add(_panelLeds);
            Controls.Add(_statusStrip);
            Controls.Add(_menuStrip);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = Properties.Resources.RendaLio;
            MainMenuStrip = _menuStrip;
            MaximizeBox = false;
            Name = "FormMain";
            StartPosition = FormStartPosition.CenterScreen;
            Text = Language.RendaLio;
            Paint += new PaintEventHandler(FormMain_Paint);
            MouseDown += new MouseEventHandler(FormMain_MouseDown);
            _menuStrip.ResumeLayout(false);
            _menuStrip.PerformLayout();
            _statusStrip.ResumeLayout(false);
            _statusStrip.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// The Puzzle is created first because InitializeComponent binds the copy delegates to it.
        /// Assigning a new Puzzle to _puzzle later would leave those items copying from the old
        /// board and the event handlers wired to it.
        /// </summary>
        public FormMain() : base()
        {
            _puzzle = new Puzzle();
            InitializeComponent();

            _puzzle.SelectedChanged += new Puzzle.SelectedChangedEventHandler(Puzzle_SelectedChanged);
            // A placement and a change of mode, such as the last digit solving the board, both
            // refresh the same two status labels.
            _puzzle.PlacementCountChanged += new Puzzle.PlacementCountChangedEventHandler(ShowStatus);
            _puzzle.ModeChanged += new Puzzle.ModeChangedEventHandler(ShowStatus);
            // Fills the labels once, since no event has fired yet for the new Puzzle.
            ShowStatus();
        }

        private Puzzle _puzzle;
        /// <summary>
        /// One painter per digit, index 0 to 8, matching Candidates[i] in PanelLeds_Paint.
        /// </summary>
        private Led.Painter[] _leds = Enumerable.Range(0, 9).Select(i => new Led.Painter(i)).ToArray();
        private MenuStrip _menuStrip;
        private ToolStripMenuItem _menuFile;
        private ToolStripMenuItem _menuEdit;
        private ToolStripMenuItem _menuPuzzle;
        private ToolStripMenuItem _menuPuzzleGenerate;
        private ToolStripMenuItem _menuPuzzleSymmetry;
        private ToolStripMenuItem _menuHint;
        private ToolStripMenuItem _menuView;
        private ToolStripMenuItem _menuViewMarkers;
        private ToolStripMenuItem _menuHelp;
        private ToolStripMenuItem _menuHelpAbout;
        private Panel _panelLeds;
        private StatusStrip _statusStrip;
        private ToolStripStatusLabel _statusMode;
        private ToolStripStatusLabel _statusCount;
        private ToolStripStatusLabel _statusMessage;

        /// <summary>
        /// In Solved mode the label shows the Language text, and in every other mode the enum name.
        /// The count reads as digits placed over Puzzle.CellCount, so two placed digits show "2/"
        /// followed by the cell count.
        /// </summary>
        private void ShowStatus()
        {
            _statusMode.Text = _puzzle.Mode == Mode.Solved ? Language.PuzzleSolved : _puzzle.Mode.ToString();
            _statusCount.Text = _puzzle.DigitsPlaced + "/" + Puzzle.CellCount;
        }

        /// <summary>
        /// Draws only the cells the Puzzle has marked as changed, on a Graphics made outside any
        /// Paint event. It then invalidates the LED panel, because the selected cell's candidates
        /// may have changed too. Keyboard edits, Step and the markers toggle use it, since none of
        /// them needs a full redraw.
        /// </summary>
        private void PaintChanged()
        {
            using (Graphics g = CreateGraphics())
                _puzzle.PaintChanged(g);
            _panelLeds.Invalidate();
        }

        // The whole board is drawn again: under Mono a cell painted over the old selection
        // keeps a trace of its red outline.
        private void Puzzle_SelectedChanged()
        {
            Invalidate(true);
        }

        // The selected cell's digits: green where required in one of its houses, orange where
        // only possible, off where struck; all disabled once the cell holds a digit.
        private void PanelLeds_Paint(object sender, PaintEventArgs e)
        {
            Cell cell = _puzzle.Selected;
            for (int i = 0; i <= 8; i++)
            {
                Candidate candidate = cell.Candidates[i];
                Led.Color color = Led.Color.Off;
                // A filled cell shows every LED disabled, whatever its candidates hold. Only empty
                // cells show green, orange or off.
                if (cell.Digit > 0)
                    color = Led.Color.Disabled;
                else if (candidate.Available)
                    color = candidate.IsRequired ? Led.Color.Green : Led.Color.Orange;
                _leds[i].Paint(e.Graphics, color);
            }
        }

        private void FormMain_Paint(object sender, PaintEventArgs e)
        {
            _puzzle.Paint(e.Graphics);
        }

        private void FormMain_MouseDown(object sender, MouseEventArgs e)
        {
            // Only the left button selects; other buttons are ignored.
            if (e.Button != MouseButtons.Left)
                return;

            // Stops at the first cell whose shape holds the point. A click that hits no cell
            // leaves the selection as it is.
            foreach (Cell cell in _puzzle.Cells)
                if (cell.IsHit(e.X, e.Y))
                {
                    _puzzle.SetSelected(cell);
                    return;
                }
        }

        /// <summary>
        /// Arrow keys and Tab move the selection and return true, so the form keeps them instead of
        /// moving focus between controls. Other keys are split below into key code and modifiers.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            Cell selected = _puzzle.Selected;
            switch (keyData)
            {
                case Keys.Left:
                    _puzzle.SetSelected(selected.CellLeft);
                    return true;
                case Keys.Right:
                    _puzzle.SetSelected(selected.CellRight);
                    return true;
                case Keys.Up:
                    _puzzle.SetSelected(selected.CellUp);
                    return true;
                case Keys.Down:
                    _puzzle.SetSelected(selected.CellDown);
                    return true;
                case Keys.Tab:
                    _puzzle.SetSelected(selected.CellNext);
                    return true;
                // Matched as the exact combination, so Shift+Tab steps back while plain Tab steps
                // forward.
                case Keys.Shift | Keys.Tab:
                    _puzzle.SetSelected(selected.CellPrevious);
                    return true;
            }

            // Masks off Shift, Control and Alt, so keyData == key below means no modifier was
            // held. For Ctrl+5, key is D5, digit is 5 and keyData equals Control | D5, so
            // candidate index 4 is toggled.
            Keys key = keyData & Keys.KeyCode;
            int digit = DigitOf(key);
            // Plus and minus, on the main row or the keypad, step the filter digit whatever
            // modifiers are held, since only key is compared.
            if (key == Keys.Oemplus || key == Keys.Add)
                _puzzle.FilterDigitUp();
            else if (key == Keys.OemMinus || key == Keys.Subtract)
                _puzzle.FilterDigitDown();
            else if (digit == 0 && keyData == key)
                _puzzle.SetFilterDigit(0);
            else if (digit > 0 && keyData == key)
            {
                // A digit goes only into an empty cell that still has it as a candidate. Otherwise
                // nothing changes, yet the key is still consumed and repainted.
                if (selected.Digit == 0 && selected.Candidates[digit - 1].Available)
                    selected.SetDigit(digit);
            }
            else if (digit > 0 && keyData == (Keys.Control | key))
            {
                // Pencil marks can be struck or restored only in empty cells.
                if (selected.Digit == 0)
                    selected.Candidates[digit - 1].Toggle();
            }
            else
                return base.ProcessCmdKey(ref msg, keyData);

            // Every handled branch reaches this, even one that changed nothing; the partial
            // repaint keeps the board and the LEDs current.
            PaintChanged();
            return true;
        }

        // The digit of a top row or keypad digit key, else -1.
        private static int DigitOf(Keys key)
        {
            // Keys.D0 to D9 and NumPad0 to NumPad9 are consecutive values, so subtraction gives
            // the digit: NumPad7 - NumPad0 = 7. Letters and every other key give -1, which
            // ProcessCmdKey treats as no digit.
            if (key >= Keys.D0 && key <= Keys.D9)
                return key - Keys.D0;
            if (key >= Keys.NumPad0 && key <= Keys.NumPad9)
                return key - Keys.NumPad0;
            return -1;
        }

        // After New, Open, Paste and the Puzzle menu: the whole board and the status strip again.
        private void ShowBoard(string message)
        {
            // The true argument also invalidates child controls, so the LED panel is redrawn with
            // the board.
            Invalidate(true);
            ShowStatus();
            _statusMessage.Text = message;
        }

        private void MenuFileNew_Click(object sender, EventArgs e)
        {
            _puzzle.Reset(false);
            ShowBoard(string.Empty);
        }

        private void MenuFileOpen_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "All files (*.*)|*.*";
                // Cancel leaves the board and the status message untouched.
                if (dialog.ShowDialog(this) != DialogResult.OK)
                    return;
                // On false only the message changes. The name is shown without its folder.
                if (_puzzle.OpenFromFile(dialog.FileName))
                    ShowBoard(System.IO.Path.GetFileName(dialog.FileName));
                else
                    _statusMessage.Text = "Not a puzzle: " + System.IO.Path.GetFileName(dialog.FileName);
            }
        }

        private void MenuFileSave_Click(object sender, EventArgs e)
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.Filter = "All files (*.*)|*.*";
                // Suggests the name the Puzzle last recorded, which opening a file sets, as the
                // tests check.
                dialog.FileName = _puzzle.FileName;
                if (dialog.ShowDialog(this) != DialogResult.OK)
                    return;
                _puzzle.SaveToFile(dialog.FileName);
                _statusMessage.Text = "Saved " + System.IO.Path.GetFileName(dialog.FileName);
            }
        }

        private void MenuFileExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        // Each copy item holds the Puzzle method that makes its text.
        private void MenuEditCopy_Click(object sender, EventArgs e)
        {
            ToolStripMenuItem item = (ToolStripMenuItem)sender;
            Clipboard.SetText(((Func<string>)item.Tag)());
            _statusMessage.Text = "Copied to the clipboard";
        }

        private void MenuEditPaste_Click(object sender, EventArgs e)
        {
            // The tests show that a refused text leaves the board as it was, so only the message
            // needs updating here.
            if (_puzzle.OpenFromString(Clipboard.GetText(), string.Empty))
                ShowBoard("Pasted");
            else
                _statusMessage.Text = "The clipboard holds no puzzle";
        }

        private void MenuPuzzleValidate_Click(object sender, EventArgs e)
        {
            // A valid puzzle switches to Play, so digits typed from then on are the player's, not
            // givens.
            if (_puzzle.ValidatePuzzle())
            {
                _puzzle.SetMode(Mode.Play);
                ShowBoard("The puzzle is valid: play");
            }
            else
                ShowBoard("The puzzle has no single solution");
        }

        private void MenuPuzzleGenerate_Click(object sender, EventArgs e)
        {
            // Unboxes the level that InitializeComponent stored in Tag.
            int level = (int)((ToolStripMenuItem)sender).Tag;
            _puzzle.FindRandomPuzzle(level);
            _puzzle.SetMode(Mode.Play);
            ShowBoard("Level " + level + ", symmetry " + _puzzle.Symmetry.Type);
        }

        private void MenuPuzzleSymmetry_Click(object sender, EventArgs e)
        {
            // Acts like radio buttons: only the clicked item stays checked.
            foreach (ToolStripMenuItem item in _menuPuzzleSymmetry.DropDownItems)
                item.Checked = item == sender;
            _puzzle.SelectSymmetry((SymmetryType)((ToolStripMenuItem)sender).Tag);
        }

        private void MenuPuzzleRandomSolution_Click(object sender, EventArgs e)
        {
            // Clears the board before a full solution is found for it.
            _puzzle.Reset(false);
            _puzzle.FindRandomSolution();
            ShowBoard(string.Empty);
        }

        // Restart puts the puzzle in Setup mode: one in play is played again, unless its givens fill the board.
        private void MenuPuzzleRestart_Click(object sender, EventArgs e)
        {
            // Read before Restart, which sets Setup mode, so the earlier mode is not lost. If the
            // givens fill the board, Restart leaves a mode other than Setup and no SetMode is
            // made.
            bool playing = _puzzle.Mode != Mode.Setup;
            _puzzle.Restart();
            if (playing && _puzzle.Mode == Mode.Setup)
                _puzzle.SetMode(Mode.Play);
            ShowBoard(string.Empty);
        }

        private void MenuHintHint_Click(object sender, EventArgs e)
        {
            // Only describes the next step. The board is unchanged, so nothing is repainted.
            _statusMessage.Text = _puzzle.GetStep(false);
        }

        private void MenuHintStep_Click(object sender, EventArgs e)
        {
            // Takes the step, then repaints the cells it changed.
            _statusMessage.Text = _puzzle.GetStep(true);
            PaintChanged();
        }

        // Rated on a copy of the givens, so that the board on screen stays as it is.
        private void MenuHintScore_Click(object sender, EventArgs e)
        {
            // Only the givens are copied, so the player's digits and pencil marks do not affect
            // the score.
            Puzzle rated = new Puzzle();
            rated.OpenFromString(_puzzle.CopyGivensToString(), string.Empty);
            MessageBox.Show(this, "Score: " + rated.GetScore(), "Score", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void MenuView_DropDownOpening(object sender, EventArgs e)
        {
            // Syncs the check mark with the Puzzle each time the menu opens, since the menu item
            // does not keep it.
            _menuViewMarkers.Checked = _puzzle.ShowMarkers;
        }

        private void MenuViewMarkers_Click(object sender, EventArgs e)
        {
            _puzzle.ToggleMarkers();
            PaintChanged();
        }

        private void MenuHelpAbout_Click(object sender, EventArgs e)
        {
            using (AboutRendaLio about = new AboutRendaLio())
                about.ShowDialog(this);
        }
    }
}
