/*
 * Lists finance charges, statement layouts and document layouts as code-and-name pairs, with the
 * document layouts filtered by a document type enum value.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.SalesLedger {
    public interface IDocumentLayoutsSDAO : ISageBaseDAO {
        List<CodeAndNameDTO> GetFinanceCharges();
        List<CodeAndNameDTO> GetDocumentLayouts(Prilelia.Sage200.Finance.Types.DocumentTypeEnum enumValue);
        List<CodeAndNameDTO> GetStatementLayouts();
    }
}
