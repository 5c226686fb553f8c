/*
 * Abstract data-contract base for trader DTOs, adding four serialized members to MasterBaseDTO: a
 * timing-records string, a serialization start time and two nullable flags. Each property is a
 * plain field-backed accessor with no checks, so any value, including null, is stored as given.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public abstract class TraderBaseDTO : MasterBaseDTO
    {
        private string _TimingRecords;
        [DataMember]
        public string TimingRecords
        {
            get
            {
                return (this._TimingRecords);
            }
            set
            {
                this._TimingRecords = value;
            }
        }

        /// <summary>
        /// Unset, this holds DateTime.MinValue rather than null, since the type is not nullable.
        /// </summary>
        private DateTime _SerializationStart;
        [DataMember]
        public DateTime SerializationStart
        {
            get
            {
                return (this._SerializationStart);
            }
            set
            {
                this._SerializationStart = value;
            }
        }

        /// <summary>
        /// Nullable, so null (the default) stays distinct from an explicit false.
        /// </summary>
        private Nullable<bool> _AutoGenerateReference;

        [DataMember]
        public Nullable<bool> AutoGenerateReference
        {
            get
            {
                return (this._AutoGenerateReference);
            }
            set
            {
                this._AutoGenerateReference = value;
            }
        }

        private Nullable<bool> _Hidden;
        [DataMember]
        public Nullable<bool> Hidden
        {
            get
            {
                return (this._Hidden);
            }
            set
            {
                this._Hidden = value;
            }
        }


        /// <summary>
        /// Protected, so only derived types can create an instance.
        /// </summary>
        protected TraderBaseDTO()
        { }
    }
}
