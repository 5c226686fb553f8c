/*
 * Checks that each of the ten contact slots on a trader type has a primary key range whenever any
 * other range for that contact is present, then appends the base validator's results. For each
 * contact it builds a list of (name, present) pairs from the cached range group status. The list
 * covers fourteen contact fields, plus Role and PreferredContact under each of five roles. Errors
 * found here are collected into the returned list; the throw flag is only passed on to the base
 * validation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.Trader
{
    public class TraderRangeStatusValidator<T> : RangeStatusValidator
        where T : TraderDTO
    {
        public TraderRangeStatusValidator(ISpreadsheetIO spreadsheetIo, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IExcelMetaDataCache excelMetaDataCache)
            : base(spreadsheetIo, rangeGroupStatusCache, excelMetaDataCache)
        {
        }

        protected override List<ErrorMessageDTO> InternalValidateRanges(bool throwExceptionOnError)
        {
            // The status snapshot is read once and shared by every check below, so all contacts
            // are judged against the same state.
            var rngStatusDTO = RangeGroupStatusCache.GetData();
            var errors = new List<ErrorMessageDTO>();
            
            var contactExpression = new List<Expression<Func<T, object>>>
            {
                p => p.Contact1,
                p => p.Contact2,
                p => p.Contact3,
                p => p.Contact4,
                p => p.Contact5,
                p => p.Contact6,
                p => p.Contact7,
                p => p.Contact8,
                p => p.Contact9,
                p => p.Contact10,
            };

            var contactPropertyExpression = new List<Expression<Func<ContactDTO, object>>>
            {
                p => p.Role1,
                p => p.Role2,
                p => p.Role3,
                p => p.Role4,
                p => p.Role5
            };

            foreach (var contactExp in contactExpression)
            {
                // The lambda captures the current contactExp, so each call checks a field under
                // this contact slot only. It returns the field's full property name as the label,
                // with its presence flag.
                Func<Expression<Func<ContactDTO, object>>, (string, bool)> getRangeStatus =
                    expr => (ExUtils.GetFullPropertyName(expr), rngStatusDTO.PropertyExistsOnChild<T, ContactDTO>(contactExp, expr));

                var rangesExist = new List<(string, bool)>
                {
                   getRangeStatus(p => p.FirstName),
                   getRangeStatus(p => p.MiddleName),
                   getRangeStatus(p => p.LastName),
                   getRangeStatus(p => p.TelephoneArea),
                   getRangeStatus(p => p.TelephoneCountry),
                   getRangeStatus(p => p.TelephoneNumber),
                   getRangeStatus(p => p.FaxArea),
                   getRangeStatus(p => p.FaxCountry),
                   getRangeStatus(p => p.FaxNumber),
                   getRangeStatus(p => p.MobileArea),
                   getRangeStatus(p => p.MobileCountry),
                   getRangeStatus(p => p.MobileNumber),
                   getRangeStatus(p => p.Email),
                   getRangeStatus(p => p.Website)
                };

                foreach (var contactPropertyExp in contactPropertyExpression)
                {
                    var memberName = ExUtils.GetMemberName(contactPropertyExp);

                    // Joins the contact slot with a role member name, for example Contact1 and
                    // Role2, giving a path from T to that role so its fields can be looked up.
                    Expression<Func<T, object>> memberNameExpression = ExUtils.CreateExpression<T, ContactDTO>(contactExp, memberName);

                    rangesExist.AddRange(new List<(string, bool)>
                    {
                        ("Role", rngStatusDTO.PropertyExistsOnChild<T, RoleDTO>(memberNameExpression, p => p.Role)),
                        ("PreferredContact", rngStatusDTO.PropertyExistsOnChild<T, RoleDTO>(memberNameExpression, p => p.PreferredContact))
                    });
                }

                var pkRangeExists = getRangeStatus(p => p.PrimaryKey).Item2;
                var memberNameVal = ExUtils.GetMemberName(contactExp);

                // For example, if Contact3 has FirstName and Email ranges but no PrimaryKey range,
                // one error is added, naming Contact3 and FirstName, the first present entry in
                // list order.
                if (rangesExist.Any(p => p.Item2) && !pkRangeExists)
                {
                    var errorMsg = new ErrorMessageDTO("PrimaryKeyRangeShouldExistIfAnyContactRangeExists",
                        $"Primary Key range should be added for {memberNameVal} as one of the ranges ({rangesExist.First(p => p.Item2).Item1}) is present for {memberNameVal}");
                    errors.Add(errorMsg);
                }
            }

            // Base results are appended after the contact errors, so contact errors come first in
            // the list.
            errors.AddRange(base.InternalValidateRanges(throwExceptionOnError));
            return errors;
        }
    }


}
