/*
 * Holds the Sage version, build version and active user name as data-contract members, copied once
 * from an ISageApplication when constructed. The values are snapshots: later changes on the
 * application are not reflected unless a setter is called, and Reset leaves them as they are.
 */
using Autofac;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Sage.Accounting.Exceptions.Financials;
using Prilelia.API.Common;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Server
{
    [DataContract]
    public class SageVersionProvider : ISageVersionProvider, IReset
    {
        private int _sageVersion;
        private int _sageBuildVersion;
        private string _activeUserName;

        public SageVersionProvider(API.Types.Interfaces.ISageApplication sageApplication)
        {
            API.Types.Ensure.IsNotNull(nameof(sageApplication), sageApplication);
            SageVersion = sageApplication.SageVersion;
            SageBuildVersion = sageApplication.SageBuildVersion;
            ActiveUserName = sageApplication.ActiveUserName;
        }

        public void Reset()
        {
        }

        /// <summary>
        /// Serialized through its DataMember attribute; the public setter lets deserialization or a
        /// caller overwrite the value copied in the constructor.
        /// </summary>
        [DataMember]
        public int SageVersion
        {
            get
            {
                return _sageVersion;
            }
            set
            {
                _sageVersion = value;
            }
        }

        [DataMember]
        public int SageBuildVersion
        {
            get
            {
                return _sageBuildVersion;
            }
            set
            {
                _sageBuildVersion = value;
            }
        }

        [DataMember]
        public string ActiveUserName
        {
            get
            {
                return _activeUserName;
            }
            set
            {
                _activeUserName = value;
            }
        }
    }
}
