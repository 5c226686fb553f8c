/*
 * An exception type with only a parameterless constructor, carrying no message or data of its own.
 */
using System;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Common;

namespace Prilelia.Sage200.NLJournals.Server
{
    class JournalExistException : Exception
    {
        public JournalExistException()
        {
             
        }
    }


}
