/*
 * Wraps an integer id; the implicit conversion lets a subclass call base(42) rather than base(new
 * EventId(42)).
 */
namespace ElvaRia.Eventer
{
    public struct EventId
    {
        public EventId(int id)
        {
            Id = id;
        }

        public int Id { get; }

        public static implicit operator EventId(int i) => new EventId(i);

        public override string ToString()
        {
            return Id.ToString();
        }
    }
}
