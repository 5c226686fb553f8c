/*
 * A serializable record for a project code with its description, status and completion figure, all
 * held as strings. PercentageComplete is text rather than a number, so nothing here checks its
 * range or format, and consumers must parse it themselves.
 */
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    [DataContract]
    public class ProjectCodeDTO
    {
        private string _Code;
        private string _Description;
        private string _Status;
        private string _PercentageComplete;

        [DataMember]
        public String Code
        {
            get { return _Code; }
            set { _Code = value; }
        }
        [DataMember]
        public String Description
        {
            get { return _Description; }
            set { _Description = value; }
        }
        [DataMember]
        public String Status
        {
            get { return _Status; }
            set { _Status = value; }
        }
        [DataMember]
        public String PercentageComplete
        {
            get { return _PercentageComplete; }
            set { _PercentageComplete = value; }
        }
    }
}
