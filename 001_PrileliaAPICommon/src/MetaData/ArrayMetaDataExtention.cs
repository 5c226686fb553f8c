using Prilelia.API.Types.MetaData;
using System;
using System.Linq.Expressions;

namespace Prilelia.API.Common.MetaData
{
    /// <summary>
    /// Extension methods that register field definitions on an ArrayMetaData. Every overload ends
    /// in the full four-argument Add, so any change in behaviour belongs there.
    /// </summary>
    public static class ArrayMetaDataExtention
    {
        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        //   description:
        //     The Description to be applied to the SinkClient2Client control.
        //
        //   length:
        //     The maximum length of the data that will reside in this property.
        //
        //   specialProperty:
        //     The SpecialProperty type assigned.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression, string description, short length, Prilelia.DTO.Base.Attributes.SpecialProperties specialProperty)
        {
            // The final false argument is passed unchanged to MetaDataBuilder. The overloads below
            // always reach this line with their own defaults filled in.
            MetaDataField mdf = MetaDataBuilder.CreateMetaDataField<T>(expression, description, length, specialProperty, false);

            // The field takes the array's Level before it is stored, so every definition in one
            // ArrayMetaData shares the same TransactionLevel.
            mdf.TransactionLevel = arrayMetaData.Level;
            // Each call appends a new entry, even for an expression that was already added.
            // Duplicates are not detected here.
            arrayMetaData.MetaDataDefinition.Add(mdf);

            // The field is returned after it has been added, so the caller can go on configuring
            // the instance that is already in MetaDataDefinition.
            return mdf;
        }

        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        //   description:
        //     The Description to be applied to the SinkClient2Client control.
        //
        //   specialProperty:
        //     The SpecialProperty type assigned.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression, string description, Prilelia.DTO.Base.Attributes.SpecialProperties specialProperty)
        {
            // A length of 0 is the default used when no length is given.
            return arrayMetaData.Add<T>(expression, description, 0, specialProperty);
        }

        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        //   length:
        //     The maximum length of the data that will reside in this property.
        //
        //   specialProperty:
        //     The SpecialProperty type assigned.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression, short length, Prilelia.DTO.Base.Attributes.SpecialProperties specialProperty)
        {
            // The description defaults to string.Empty, not null.
            return arrayMetaData.Add<T>(expression, string.Empty, length, specialProperty);
        }

        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        //   description:
        //     The Description to be applied to the SinkClient2Client control.
        //
        //   length:
        //     The maximum length of the data that will reside in this property.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression, string description, short length)
        {
            // The literal 0 converts to the SpecialProperties enum, so no special-property flags
            // are set.
            return arrayMetaData.Add<T>(expression, description, length, 0);
        }

        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        //   description:
        //     The Description to be applied to the SinkClient2Client control.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression, string description)
        {
            // Length 0 and no special-property flags.
            return arrayMetaData.Add<T>(expression, description, 0, 0);
        }

        //
        // Summary:
        //     Adds a new field definition to this Array Meta Data
        //
        // Parameters:
        //   expression:
        //     The expression that identifies the property that this (full) definition is for.
        //
        // Type parameters:
        //   T:
        //     The type of the DTO.
        //
        // Returns:
        //     The parameter Request Field object.
        //
        // Remarks:
        //     This is for the "full" definition.  To use the "simple" form, see the Add for
        //     Array Meta Data without the "length" parameter.
        public static MetaDataField Add<T>(this ArrayMetaData arrayMetaData, Expression<Func<T, object>> expression)
        {
            // Empty description, length 0 and no special-property flags, which makes this the
            // smallest definition.
            return arrayMetaData.Add<T>(expression, string.Empty, 0, 0);
        }
    }
}
