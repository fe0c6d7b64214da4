/*
 * Names three game phases, Setup, Play and Solved, valued 0 to 2.
 */
namespace Game;

public enum Mode
{
    Setup,
    Play,
    Solved,
}
