/*
 * Confirms the purchase order or return held on the DTO, then removes the lines marked deleted,
 * reporting problems as messages and a false result. Setup runs once: it marks the order dirty,
 * locks it and attaches new, unchanged child lines to the Lines collection. Confirm is then
 * called. Deleted lines go through the same allow-and-retry handling as elsewhere, but blocking
 * errors are recorded and do not propagate. An Ex20355Exception is retried as allowable when
 * IgnoreWarning accepts it. The lock is disposed on every false result and left held on every true
 * one.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.POP.Order
{
    using System;
    using System.Collections.Generic;

    using global::Sage.Accounting;
    using global::Sage.Accounting.POP;
    using global::Sage.Accounting.Common;
    using global::Sage.Accounting.OrderProcessing;
    using global::Sage.Accounting.Exceptions;

    using global::Sage.Accounting.SOP;

    using Prilelia.Sage200.Server.Validation;
    using Prilelia.Sage200.Server.Types;

    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;


    public class PurchaseOrderConfirmValidator : DTOWarningValidator<PurchaseOrderDTOBase>
    {
        public PurchaseOrderConfirmValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PurchaseOrderDTOBase objectToValidate)
        {
            if (objectToValidate.SageObject == null)
                throw new Exception("Sage object required.");

            // A new list is assigned on each call, so parameters from an earlier run are not
            // carried over.
            MessageParameters = new List<string>();
            var isValid = true;
            POPOrderReturn order = null;
            // Guards the setup block. A retry after an allowed Ex20355Exception then neither locks
            // the order again nor adds the new lines a second time.
            var updateOrder = true;
            while (true)
            {
                try
                {
                    if (updateOrder)
                    {
                        order = (POPOrderReturn)objectToValidate.SageObject;
                        order.IsDirty = true;
                        // The lock is kept on the DTO so that each failure path below can dispose
                        // it.
                        objectToValidate.SageActiveLock = Application.Lock(order);
                        foreach (PurchaseOrderDetailDTO item in objectToValidate.Children)
                        {
                            // Only add the child object if it is new, not dirty, not deleted and not ignored.
                            if (item.IsNew && !item.IsDirty && !item.IsDeleted && !item.IsIgnored)
                            {
                                var itemStatus = ((POPOrderReturnLine)item.SageObject).Status;
                                // Force the item status as Db so that it will be added to the lines collection.
                                ((POPOrderReturnLine)item.SageObject).Status = global::Sage.ObjectStore.ObjectStatusFlags.Db;
                                order.Lines.Add(item.SageObject);
                                // Reset the status to what it was (probably New) so that it doesn't create two items when the order is saved.
                                ((POPOrderReturnLine)item.SageObject).Status = itemStatus;
                            }
                        }
                        updateOrder = false;
                    }

                    // Both branches end with Confirm on a POPOrderReturn. The middle cast to
                    // POPReturn or POPOrder throws InvalidCastException if the Sage object does
                    // not match the DTO type.
                    if (objectToValidate is POReturnDTO)
                    {
                        ((POPOrderReturn)((POPReturn)objectToValidate.SageObject)).Confirm();
                    }
                    else
                    {
                        ((POPOrderReturn)((POPOrder)objectToValidate.SageObject)).Confirm();
                    }

                    // Deleted lines are handled only after Confirm succeeds. An exception from
                    // Confirm skips this loop and goes to the outer catches.
                    foreach (PurchaseOrderDetailDTO itemLine in objectToValidate.Children)
                    {
                        if (itemLine.IsDeleted)
                        {
                            
                            while (true)
                            {
                                var line = (POPOrderReturnLine)itemLine.SageObject;
                                try
                                {
                                    line.RemoveLine(true, false);
                                    break;
                                }
                                // If an exception is raised while attempting to remove the line it may allow you to reattempt the removal
                                //  after adding the exception class to the AllowableWarnings. 
                                catch (Ex20471Exception)
                                {
                                    // Allowable warnings are registered and the removal is
                                    // retried. Ex20471Exception and allocated stock attach to the
                                    // line; Ex21350Exception and Ex21369Exception attach to the
                                    // owning order.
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
                                catch (LineHasBeenFullyDespatchedException ex)
                                {
                                    // A blocking error records its message, marks the result
                                    // invalid and stops retrying this line. The outer loop still
                                    // goes on to the remaining deleted lines, so each failing line
                                    // adds its own message.
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (LineHasBeenPartiallyDespatchedException ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (LineHasBeenFullyReceivedException ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (LineHasBeenPartiallyReceivedException ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20284Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20293Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20380Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (PriceAndDiscountHaveManualValuesException ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20470Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20469Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20499Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (Ex20242Exception ex)
                                {
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                                catch (SageAccountingException ex)
                                {
                                    // Any other Sage accounting error from a removal is handled
                                    // like the blocking ones. It stays inside this loop and never
                                    // reaches the outer catch.
                                    AddMessage(ex.Message);
                                    isValid = false;
                                    break;
                                }
                            }
                        }
                    }
                    // On failure the lock is released. On success it stays held in SageActiveLock.
                    if (!isValid)
                    {
                        ((ActiveLock)objectToValidate.SageActiveLock).Dispose();
                    }
                    return isValid;
                }
                catch (Ex20355Exception)
                {
                    // Ex20355Exception is matched against the OverCreditLimit warning key, with
                    // the order's account as its parameter.
                    if (IgnoreWarning(objectToValidate, "OverCreditLimit", new[] { objectToValidate.Account }))
                    {
                        // When the parent ignores all warnings, the DTO is flagged as ignored and
                        // accepted at once. Confirm is not retried and the lock stays held.
                        if (objectToValidate.Parent.IgnoreAllWarnings)
                        {
                            objectToValidate.IsIgnored = true;
                            return true;
                        }
                        // Otherwise the warning is made allowable on the order and the document
                        // status is set to live. The loop then reruns Confirm, skipping setup
                        // because updateOrder is already false.
                        Application.AllowableWarnings.Add(order, typeof(Ex20355Exception));
                        order.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive;
                        continue;
                    }
                    ((ActiveLock)objectToValidate.SageActiveLock).Dispose();
                    // A declined warning releases the lock (just above) and fails validation with
                    // no retry.
                    return false;
                }
                catch(SageAccountingException ex)
                {
                    // Any other Sage accounting error from setup, from Confirm or outside the
                    // per-line handling is reported under the Generic key. The lock is released
                    // and validation fails.
                    AddMessage("Generic", ex.Message);
                    ((ActiveLock)objectToValidate.SageActiveLock).Dispose();
                    return false;
                }

            }
        }

    }
}
