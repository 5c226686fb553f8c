/*
 * Validators call AddMessage to record a text message as a Generic error carrying the DTO's
 * SourceId.
 */
using Prilelia.DTO.Base;

namespace Prilelia.Server.Plugins.Validation
{
    public abstract class ValidationBase
    {
        protected void AddMessage(BusinessDTO dto, string message) => AddMessage(dto, "Generic", message);

        private void AddMessage(BusinessDTO dto, string messageId, string message) {
            var errMsg = new ErrorMessageDTO {
                MessageId = messageId,
                IdMappedOK = true,
                SourceId = dto.SourceId,
                Parameters = new string[] { message }
            };

            // Each main DTO from GetMainDTOs gets the message in its ErrorList; if none are
            // returned, nothing is recorded.
            foreach(MainBusinessDTO mainDto in dto.GetMainDTOs())
                mainDto.ErrorList.Add(errMsg);
        }
    }
}
