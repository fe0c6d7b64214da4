namespace Game.Led;

using Rectangle = System.Drawing.Rectangle;
using SystemBrushes = System.Drawing.SystemBrushes;

public class Painter
{
    private static bool Initialized = false;
    private static System.Drawing.Font Font1;
    private static System.Drawing.Brush[] BrushShade1 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade2 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade3 = new System.Drawing.Brush[6];
    private static System.Drawing.Brush[] BrushShade4 = new System.Drawing.Brush[6];
    private static System.Drawing.Pen[] PenBorder = new System.Drawing.Pen[6];
    private int Index;
    private string Caption;
    private Rectangle Rect1;
    private Rectangle Rect2;
    private Rectangle Rect3;
    private Rectangle Rect4;
    private Rectangle Rect5;
    private int X;
    private int Y;

    private static void Initialize()
    {
        Initialized = true;
        Font1 = new System.Drawing.Font("Courier New", 10f);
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

    public Painter(int index)
    {
        if (!Initialized)
        {
            Initialize();
        }

        Index = index;
        Caption = checked(index + 1).ToString();
        Painter h = this;
        Rectangle rect = new Rectangle(checked(Index * 19), 0, 16, 20);
        Rectangle rect2, rect3 = rect;
        h.Rect1 = rect;
        rect2 = rect3;
        Painter painter = this;
        Rectangle rect4 = new Rectangle(Rect1.X, Rect1.Y, 16, 6);
        rect3 = rect4;
        painter.Rect2 = rect4;
        rect2 = rect3;
        Painter painter2 = this;
        Rectangle rect5 = checked(new Rectangle(Rect1.X + 1, Rect1.Y + 1, 14, 4));
        rect3 = rect5;
        painter2.Rect3 = rect5;
        rect2 = rect3;
        Painter painter3 = this;
        Rectangle rect6 = checked(new Rectangle(Rect1.X + 2, Rect1.Y + 2, 13, 3));
        rect3 = rect6;
        painter3.Rect4 = rect6;
        rect2 = rect3;
        Painter painter4 = this;
        Rectangle rect7 = checked(new Rectangle(Rect1.X + 1, Rect1.Y + 9, 16, 15));
        rect3 = rect7;
        painter4.Rect5 = rect7;
        rect2 = rect3;
        X = checked(Rect1.X + 3);
        Y = checked(Rect1.Y + 8);
    }

    public void Paint(System.Drawing.Graphics g, Color color)
    {
        g.FillRectangle(BrushShade2[(int)color], Rect2);
        g.FillRectangle(BrushShade4[(int)color], Rect3);
        g.FillRectangle(BrushShade3[(int)color], Rect4);
        g.DrawRectangle(PenBorder[(int)color], Rect2);
        g.FillRectangle(SystemBrushes.Control, Rect5);
        if (color == Color.Disabled)
        {
            g.DrawString(Caption, Font1, SystemBrushes.ControlDark, (float)X, (float)Y);
        }
        else
            g.DrawString(Caption, Font1, SystemBrushes.ControlText, (float)X, (float)Y);
    }
}
