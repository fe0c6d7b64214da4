/*
 * Symmetry choices; Symmetry's constructor builds one cell grouping for each.
 */
namespace Game;

public enum SymmetryType
{
    None,
    R180,
    R120,
    R060,
    MRow,
    MAsc,
    MDes,
    MVer
}
