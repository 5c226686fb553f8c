/*
 * Carries one stock bin's data: its name, allocation priority, allocated and free quantities, and
 * a BinHolding balance. The constructor creates the balance, so a new instance never starts with a
 * null Balance. Members marked DataMember travel in the data contract; DefaultBinName is static
 * and shared by every instance, and SageBinItem holds an untyped object that is left out of
 * serialization.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Core;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class BinDTO : ExtendedBusinessDTO
    {
        private string _Bin;
        private int? _AllocationPriority;
        private double? _Allocated;
        private double? _FreeStock;
        private BinHolding _Balance;

        /// <summary>
        /// Static, so a change made through DefaultBinName affects every BinDTO in the process.
        /// </summary>
        private static string _DefaultBinName = "Unspecified";

        [DataMember, DTOField("Bin")]
        public string Bin
        {
            get
            {
                return _Bin;
            }
            set
            {
                _Bin = value;
            }
        }

        [DataMember, DTOField("Allocation Priority")]
        public int? AllocationPriority
        {
            get
            {
                return _AllocationPriority;
            }
            set
            {
                _AllocationPriority = value;
            }
        }

        [DataMember, DTOField("Allocated")]
        public double? Allocated
        {
            get
            {
                return _Allocated;
            }
            set
            {
                _Allocated = value;
            }
        }

        [DataMember, DTOField("Free Stock")]
        public double? FreeStock
        {
            get
            {
                return _FreeStock;
            }
            set
            {
                _FreeStock = value;
            }
        }

        [DataMember]
        public BinHolding Balance
        {
            get { return _Balance; }
            set { _Balance = value; }
        }

        public static string DefaultBinName
        {
            get { return _DefaultBinName; }
            set { _DefaultBinName = value; }
        }

        /// <summary>
        /// Has no DataMember attribute, so DataContractSerializer leaves it out of the serialized
        /// contract.
        /// </summary>
        private object _SageBinItem;
        public object SageBinItem
        {
            get { return _SageBinItem; }
            set { _SageBinItem = value; }
        }

        /// <summary>
        /// DataContractSerializer does not call constructors, so an instance it deserializes gets
        /// Balance only from the payload.
        /// </summary>
        public BinDTO()
        {
            Balance = new BinHolding();
        }
    }
}
