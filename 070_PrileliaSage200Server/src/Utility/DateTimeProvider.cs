/*
 * Supplies the current date and time by passing through to Sage's Clock, with a Reset that does
 * nothing.
 */
using System;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Common;


namespace Prilelia.Sage200.Server.Utility
{
    public class DateTimeProvider : IDateTimeProvider
    {
        public  DateTime Now => Clock.Now;

        public DateTime Today => Clock.Today;

        public void Reset()
        {
           
        }
    }
}
