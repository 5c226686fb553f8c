/*
 * Deletes the lines marked deleted on a purchase order DTO from the Sage order found by its
 * document number, then saves the order. InternalValidate collects the line numbers of the deleted
 * children. DeleteOrderLine fetches the order through the overridable GetSageObject and maps every
 * number to a line before removing anything. It then removes the lines one at a time. A removal is
 * retried after known Sage warnings are registered as allowable, and blocking errors are rethrown.
 * Totals are recalculated and Update is called only after the loop, so a thrown error skips the
 * save.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.POP.Order
{
    using System;
    using System.Linq;
    using System.Collections.Generic;
    using System.Text;

    using global::Sage.Accounting;
    using global::Sage.Accounting.POP;
    using global::Sage.Accounting.OrderProcessing;
    using global::Sage.Accounting.Exceptions;

    using Prilelia.Sage200.Server.Validation;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Finance.Server;
    using Prilelia.Sage200.Finance.Server.POP;


    public class POPDeleteLineValidator : DTOWarningValidator<PurchaseOrderDTOBase>
    {
        /// <summary>
        /// Data access used to look up the order by document number. The constructor rejects null.
        /// </summary>
        protected readonly IPurchaseOrderSDAO PurchaseOrderSDAO;

        public POPDeleteLineValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO) : base(validatorServiceAggregate)
        {
            PurchaseOrderSDAO = purchaseOrderSDAO ?? throw new ArgumentNullException("purchaseOrderSDAO");
        }

        protected override bool InternalValidate(PurchaseOrderDTOBase objectToValidate)
        {
            // Line numbers are used below as one-based positions in the Sage order's Lines
            // collection.
            var deleteItems = new List<int>();
            foreach (PurchaseOrderDetailDTO child in objectToValidate.Children)
            {
                if (child.IsDeleted)
                {

                    deleteItems.Add(child.LineNumber.Value);
                }
            }

            // The result is true whenever this returns. Failures reach the caller as exceptions,
            // never as false.
            return DeleteOrderLine(objectToValidate, deleteItems);
        }

        /// <summary>
        /// Virtual, so a subclass can supply the order another way.
        /// </summary>
        public virtual POPOrderReturn GetSageObject(OrderDTO dto)
        {
            return PurchaseOrderSDAO.FindPOPOrder(dto.DocumentNo);
        }
        
        private bool DeleteOrderLine(OrderDTO dto, List<int> deleteItems)
        {
            // The order is fetched again by document number; the DTO's own Sage object is not
            // used.
            var order =  GetSageObject(dto);

            if (order == null)
                throw new Exception("Invalid document number or order is not live.");

            var sb = new StringBuilder();

            var linesToDelete = new List<POPOrderReturnLine>();

            // Every number is mapped before any removal, so a number that is too large throws
            // before anything is deleted. With 3 lines, number 4 throws and number 3 maps to
            // Lines[2].
            foreach (var itemLine in deleteItems)
            {
                if (itemLine > order.Lines.Count)
                {
                    throw new Exception(string.Format("Line number '{0}' does not exist in the order.", itemLine));
                }
                var line = order.Lines[itemLine - 1];

                linesToDelete.Add(line);
            }

            // Throw an exception with warnings if validation fails- 
            //  this is here to ensure that no changes can be made to the data if there are some validation issues. 
            if (!string.IsNullOrWhiteSpace(sb.ToString()))
                throw new Exception(sb.ToString());

            var countDeleted = 0;
            foreach (var line in linesToDelete)
            {
                // A line with a non-zero receipt/return status and a positive receipt/return
                // quantity stops the whole run with an exception. Update is then never reached for
                // the lines already removed.
                if (line.ReceiptReturnStatus != 0 && line.ReceiptReturnQuantity > 0)
                    throw new Exception("Quantity received for line -'" + line.ItemDescription + "'. Cannot be removed.");

                // Each pass tries the removal once. Each catch either registers an allowable
                // warning and continues to retry, breaks to move on to the next line, or rethrows.
                while (true)
                {
                    try
                    {
                        // Logged before RemoveLine, so the message also appears for a failed
                        // attempt and again for each retry.
                        LogAndDebugMessage("Deleted line : " + line.ItemDescription + " of document No. : " + dto.DocumentNo + ".");
                        line.RemoveLine(true, false);
                        countDeleted++;
                        break;
                    }
                    // If an exception is raised while attempting to remove the line it may allow you to reattempt the removal
                    //  after adding the exception class to the AllowableWarnings. 
                    catch (Ex20471Exception)
                    {
                        // Ex20471Exception and LineHasAllocatedStockException are allowed on the
                        // line itself. Ex21350Exception and Ex21369Exception are allowed on the
                        // line's owning order.
                        Application.AllowableWarnings.Add(line, typeof(Ex20471Exception));
                        continue;
                    }
                    catch (Ex21350Exception)
                    {
                        Application.AllowableWarnings.Add(line.POPOrderReturn, typeof(Ex21350Exception));
                        continue;
                    }
                    catch (Ex21369Exception)
                    {
                        Application.AllowableWarnings.Add(line.POPOrderReturn, typeof(Ex21369Exception));
                        continue;
                    }
                    catch (LineHasAllocatedStockException)
                    {
                        Application.AllowableWarnings.Add(line, typeof(LineHasAllocatedStockException));
                        continue;
                    }
                    catch (LineHasBeenFullyDespatchedException)
                    {
                        // Blocking conditions stop the whole run before the order is saved.
                        throw;
                    }
                    catch (LineHasBeenPartiallyDespatchedException)
                    {
                        throw;
                    }
                    catch (LineHasBeenFullyReceivedException)
                    {
                        throw;
                    }
                    catch (LineHasBeenPartiallyReceivedException)
                    {
                        throw;
                    }
                    catch (Ex20284Exception)
                    {
                        throw;
                    }
                    catch (Ex20337Exception)
                    {
                        throw;
                    }
                    catch (Ex20293Exception)
                    {
                        throw;
                    }
                    catch (Ex20380Exception)
                    {
                        throw;
                    }
                    catch (PriceAndDiscountHaveManualValuesException)
                    {
                        throw;
                    }
                    catch (Ex20470Exception)
                    {
                        throw;
                    }
                    catch (Ex20469Exception)
                    {
                        throw;
                    }
                    catch (Ex20499Exception)
                    {
                        throw;
                    }
                    catch (Ex20242Exception)
                    {
                        throw;
                    }
                    catch (Ex20473Exception ex)
                    {
                        // The cast holds because dto always comes from InternalValidate as a
                        // PurchaseOrderDTOBase. If IgnoreWarning accepts DeletePOPLinkToSOP, the
                        // removal is retried as allowable. Otherwise break leaves this line in
                        // place, and the order is still recalculated and saved.
                        if (IgnoreWarning((PurchaseOrderDTOBase)dto, "DeletePOPLinkToSOP", new[] { ex.Message }))
                        {
                            Application.AllowableWarnings.Add(line, typeof(Ex20473Exception));
                            continue;
                        }
                        break;
                    }
                    catch (Ex20475Exception ex)
                    {
                        // Same pattern for the ReSubmitOrderLines warning: retry when accepted,
                        // otherwise keep the line and go on.
                        if (IgnoreWarning((PurchaseOrderDTOBase)dto, "ReSubmitOrderLines", new[] { ex.Message }))
                        {
                            Application.AllowableWarnings.Add(line, typeof(Ex20475Exception));
                            continue;
                        }
                        break;
                    }
                    catch (SageAccountingException)
                    {
                        // Any other Sage accounting error is rethrown. This catch sits after the
                        // specific handlers, which are matched first.
                        throw;
                    }
                }
            }
            // Totals are recalculated once after all removals, then saved with a single Update.
            order.CalculateValues();
            order.Update();
            return true;
        }
    }
}
