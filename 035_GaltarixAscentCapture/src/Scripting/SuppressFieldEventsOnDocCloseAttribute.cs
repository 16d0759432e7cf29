/*
 * A class-level attribute holding one flag, fixed when the attribute is applied, that says whether
 * field events are suppressed when a document closes.
 */
using System;

namespace Galtarix.AscentCapture.Scripting
{
    [AttributeUsageAttribute(AttributeTargets.Class)]
    public sealed class SuppressFieldEventsOnDocCloseAttribute : Attribute
    {
        public bool SuppressFieldEventsOnDocClose
        {
            get;
            private set;
        }

        public SuppressFieldEventsOnDocCloseAttribute(bool bSuppress)
        {
            SuppressFieldEventsOnDocClose = bSuppress;
        }
    }
}
