/*
 * Links a cell into a house: the constructor fills the house's Members slot at the index, sets the
 * cell's mask bit and stores a one-based label.
 */
namespace Game
{
    public class HouseMember
    {
        public House House;
        public Cell Cell;
        public int Index;
        public string Text;
        public HouseMember(Cell ce, House hs, int ix)
        {
            this.House = hs;
            this.Cell = ce;
            this.Index = ix;
            this.Text = (ix + 1).ToString();
            this.House.Members[ix] = this;
            this.House.Mask[ce.Index] = true;
        }
    }
}
