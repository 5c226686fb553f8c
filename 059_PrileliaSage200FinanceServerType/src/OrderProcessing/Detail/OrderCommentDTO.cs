/*
 * Abstract comment line of an order detail that records where the comment should appear: on
 * account documents, picking lists and despatch notes. It must be subclassed before it can be
 * instantiated.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
  [DataContract]
  public abstract class OrderCommentDTO : OrderDetailBaseDTO
  {
    #region Fields
    /// <summary>
    /// A nullable Boolean, so unset is distinct from false. The picking list and despatch note
    /// flags are held as strings instead.
    /// </summary>
    private Boolean? _ShowOnAccountDocs;
    private string _ShowOnPickingList;
    private string _ShowOnDispatchNote;
    #endregion Fields

    #region Constructors
    protected OrderCommentDTO() : base()
    { }
    #endregion Constructors

    #region Properties
    [DataMember()]
    [DTOField("Show on account document?(Y/N)", 1)]
    public Boolean? ShowOnAccountDocs
    {
      get { return _ShowOnAccountDocs; }
      set { _ShowOnAccountDocs = value; }
    }

    [DataMember()]
    [DTOField("Show on picking list")]
    public string ShowOnPickingList
    {
      get { return _ShowOnPickingList; }
      set { _ShowOnPickingList = value; }
    }

    [DataMember()]
    [DTOField("Show on Despatch Note")]
    public string ShowOnDispatchNote
    {
      get { return _ShowOnDispatchNote; }
      set { _ShowOnDispatchNote = value; }
    }
    #endregion Properties
  }
}
