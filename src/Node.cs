/*
 * Plain data node holding links to nodes above and below, a constraint, three detail peers and a
 * candidate.
 */
namespace Game
{
    public class Node
    {
        public Node Up;
        public Node Down;
        public Constraint Head;
        public bool IsHead;
        public DetailNode Peer1;
        public DetailNode Peer2;
        public DetailNode Peer3;
        public int RandomNumber;
        public Candidate Candidate;
    }
}
