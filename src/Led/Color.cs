/*
 * Lamp states whose integer values 0 to 5 index the brush and pen arrays in Painter.
 */
namespace Game.Led;

public enum Color : int
{
    Off,
    Green,
    Orange,
    Red,
    Yellow,
    Disabled
}
