/*
 * Fills the display text of ErrorMessageDTO items from an IMessageSource. MapErrorMessage formats
 * the message ID with the item's parameters into Description, and the optional group ID with
 * GroupBaseParameters into Context. Lookup and format failures are logged or written into the item
 * instead of propagating, so one bad ID does not stop mapping of the rest of a list.
 */
using System;
using System.Linq;
using System.Resources;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using log4net;

namespace Prilelia.API.Common
{
    public class MessageMapper : IMessageMapper
    {
        private static readonly ILog logger = LogManager.GetLogger( "Logger" );
        protected readonly IMessageSource MessageSource;

        public MessageMapper(IMessageSource msgSource)
        {
            Ensure.IsNotNull<IMessageSource>("msgSource", msgSource);
            this.MessageSource = msgSource;
        }

        /// <summary>
        /// Returns the formatted text, or the fixed "(GroupMessageNotFound)" string after logging
        /// when the ID is missing or its placeholders don't fit the parameters.
        /// </summary>
        protected string BuildGroupMessage(string id, string[] parameters)
        {
            try
            {
                return this.MessageSource[id, (object[])parameters];
            }
            catch (InvalidOperationException)
            {
                this.LogError("GroupMessageNotFound for id:" + id);
            }
            catch (FormatException ex)
            {
                this.LogError("GroupMessageNotFound format error for id:" + id, (Exception)ex);
            }

            return "(GroupMessageNotFound)";
        }

        protected void LogError(string message)
        {
            this.LogError(message, (Exception)null);
        }

        protected void LogError(string message, Exception ex)
        {
            logger?.Error((object)message, ex);
        }

        public void MapErrorMessage(ErrorMessageDTO messageDTO)
        {
            Ensure.IsNotNull<IMessageSource>("messageSource", this.MessageSource);

            // Null parameters become an empty array, so a text without placeholders still formats.
            string[] messageParameters = messageDTO.Parameters == null ? new string[0] : messageDTO.Parameters.ToArray();
            try
            {
                ErrorMessageDTO messageDto = messageDTO;
                IMessageSource messageSource = this.MessageSource;
                string messageId = messageDTO.MessageId;
                object[] args = messageParameters;
                messageDto.Description = messageSource[messageId, args];
                // Set only after a successful lookup; on failure Description keeps whatever it
                // held before.
                messageDTO.IdMappedOK = true;
            }
            catch (InvalidOperationException)
            {
                string message = messageDTO.MessageId + " (message ID not mapped)";
                this.LogError(message, (Exception)null);
            }
            catch (FormatException ex)
            {
                this.LogError("MessageID format error for id:" + messageDTO.MessageId, (Exception)ex);
            }

            try
            {
                // A blank group ID leaves Context untouched; any failure writes a "not mapped"
                // note into Context instead.
                if (!string.IsNullOrWhiteSpace(messageDTO.GroupMessageID))
                    messageDTO.Context = this.MessageSource[messageDTO.GroupMessageID, (object[])messageDTO.GroupBaseParameters];
            }
            catch (Exception)
            {
                messageDTO.Context = "Context id " + messageDTO.GroupMessageID + " not mapped";
            }

        }
    }
}
