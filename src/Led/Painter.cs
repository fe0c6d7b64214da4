/*
 * Draws one numbered lamp in a strip of lamps: a colored bar with its number written below it. The
 * brushes and pens for each Color are created once, when the first Painter is constructed, and
 * kept in static arrays indexed by the Color's integer value. Each instance fixes its rectangles
 * from its index, placing lamps 19 pixels apart. Paint fills the lamp in three shades, outlines
 * it, clears the caption area and writes the one-based number, dimmed when the lamp is disabled.
 */
namespace Game.Led;

using Rectangle = System.Drawing.Rectangle;
using SystemBrushes = System.Drawing.SystemBrushes;

public class Painter
{
    /// <summary>
    /// Set by Initialize, so constructors after the first skip rebuilding the shared brushes and
    /// pens.
    /// </summary>
    private static bool Initialized = false;
    private static System.Drawing.Font Font;
    /// <summary>
    /// Every shade and pen array has one slot per Color, indexed by (int)Color: 0 Off, 1 Green, 2
    /// Orange, 3 Red, 4 Yellow, 5 Disabled.
    /// </summary>
    private static System.Drawing.Brush[] BrushShade1 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade2 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade3 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade4 = new System.Drawing.Brush[6];
    /// <summary>
    /// Border pens outline the whole lamp rectangle after it has been filled.
    /// </summary>
    private static System.Drawing.Pen[] PenBorder = new System.Drawing.Pen[6];
    private int Index;
    private string Caption;
    private Rectangle Bounds;
    private Rectangle Lamp;
    private Rectangle LampLight;
    private Rectangle LampShade;
    private Rectangle CaptionBack;
    private int X;
    private int Y;

    /// <summary>
    /// Disabled (slot 5) takes system control brushes and pens. Off (slot 0) takes greys. The other
    /// four take custom RGB ramps that get lighter from shade 1 to shade 4, each with a darker
    /// border pen.
    /// </summary>
    private static void Initialize()
    {
        Initialized = true;
        Font = new System.Drawing.Font("Courier New", 10f);
        BrushShade1[5] = SystemBrushes.ControlDark;
        BrushShade2[5] = SystemBrushes.Control;
        BrushShade3[5] = SystemBrushes.Control;
        BrushShade4[5] = SystemBrushes.ControlLight;
        PenBorder[5] = System.Drawing.SystemPens.ControlDark;
        BrushShade1[0] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(106, 106, 106));
        BrushShade2[0] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(126, 126, 126));
        BrushShade3[0] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(152, 152, 152));
        BrushShade4[0] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(204, 204, 204));
        PenBorder[0] = new System.Drawing.Pen(System.Drawing.Color.FromArgb(80, 80, 80));
        BrushShade1[1] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(32, 208, 32));
        BrushShade2[1] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(48, 224, 48));
        BrushShade3[1] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(64, 240, 64));
        BrushShade4[1] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(96, 255, 96));
        PenBorder[1] = new System.Drawing.Pen(System.Drawing.Color.FromArgb(16, 122, 16));
        BrushShade1[4] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(208, 208, 32));
        BrushShade2[4] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(224, 224, 48));
        BrushShade3[4] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(240, 240, 64));
        BrushShade4[4] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 255, 96));
        PenBorder[4] = new System.Drawing.Pen(System.Drawing.Color.FromArgb(172, 172, 16));
        BrushShade1[2] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(208, 108, 32));
        BrushShade2[2] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(224, 124, 48));
        BrushShade3[2] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(240, 140, 64));
        BrushShade4[2] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 155, 96));
        PenBorder[2] = new System.Drawing.Pen(System.Drawing.Color.FromArgb(172, 92, 16));
        BrushShade1[3] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(208, 32, 32));
        BrushShade2[3] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(224, 80, 80));
        BrushShade3[3] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(240, 108, 108));
        BrushShade4[3] = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 144, 144));
        PenBorder[3] = new System.Drawing.Pen(System.Drawing.Color.FromArgb(172, 16, 16));
    }

    /// <summary>
    /// Index is zero-based and the caption is index + 1, so lamp 0 reads "1". Each lamp is 16
    /// pixels wide and the next starts 19 pixels on, leaving a 3-pixel gap. For example, index 2
    /// gives Bounds at x 38, and its caption is drawn at x 41, y 8.
    /// </summary>
    public Painter(int index)
    {
        // The first Painter ever constructed builds the shared drawing resources.
        if (!Initialized)
        {
            Initialize();
        }

        Index = index;
        Caption = (index + 1).ToString();
        Bounds = new Rectangle(Index * 19, 0, 16, 20);
        // The lamp is the top 6 pixels of the 16 by 20 bounds. LampLight is inset 1 pixel and
        // LampShade 2 pixels from its top-left corner. Because the shade is filled over the light,
        // a one-pixel highlight stays visible along the top and left edges.
        Lamp = new Rectangle(Bounds.X, Bounds.Y, 16, 6);
        LampLight = new Rectangle(Bounds.X + 1, Bounds.Y + 1, 14, 4);
        LampShade = new Rectangle(Bounds.X + 2, Bounds.Y + 2, 13, 3);
        // The caption background starts 9 pixels down and is 16 wide from x + 1. That reaches one
        // pixel past the lamp bounds, into the gap before the next lamp.
        CaptionBack = new Rectangle(Bounds.X + 1, Bounds.Y + 9, 16, 15);
        X = Bounds.X + 3;
        Y = Bounds.Y + 8;
    }

    /// <summary>
    /// The color's integer value picks the brushes and pen directly, so color must be one of the
    /// six defined Color values.
    /// </summary>
    public void Paint(System.Drawing.Graphics g, Color color)
    {
        // The order is body, then highlight, then shade, then border, so the outline is drawn last
        // and lies on top of the fills.
        g.FillRectangle(BrushShade2[(int)color], Lamp);
        g.FillRectangle(BrushShade4[(int)color], LampLight);
        g.FillRectangle(BrushShade3[(int)color], LampShade);
        g.DrawRectangle(PenBorder[(int)color], Lamp);
        // The caption area is repainted with the control background each time, so old caption text
        // does not build up under the new one.
        g.FillRectangle(SystemBrushes.Control, CaptionBack);
        // A Disabled lamp gets a dimmed caption; every other state uses normal control text.
        if (color == Color.Disabled)
        {
            g.DrawString(Caption, Font, SystemBrushes.ControlDark, X, Y);
        }
        else
            g.DrawString(Caption, Font, SystemBrushes.ControlText, X, Y);
    }
}
