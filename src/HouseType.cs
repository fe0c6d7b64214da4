/*
 * Enumerates three house kinds, Row, Asc and Des, valued 0 to 2 in order.
 */
namespace Game;

public enum HouseType
{
    Row,
    Asc,
    Des
}
