/*
 * Base for events: each instance gets a fresh Id and a UTC timestamp at construction, while
 * EventType stays settable.
 */
using System;

namespace ElvaRia.Eventer
{
    public abstract class Event
    {
        public Guid Id { get; }
        public EventId EventId { get; }
        public EventType EventType { get; set; }
        public DateTimeOffset TimeStamp { get; }

        protected Event(EventId eventId)
        {
            Id = Guid.NewGuid();
            EventId = eventId;
            TimeStamp = DateTimeOffset.UtcNow;
        }
    }
}
