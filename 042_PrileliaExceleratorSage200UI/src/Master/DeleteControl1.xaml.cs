namespace Prilelia.Excelerator.Sage200.UI.Master
{
    /// <summary>
    /// The text box of the delete confirmation (DeleteForm), where the user types DELETE.
    /// </summary>
    public partial class DeleteControl1
    {
        public DeleteControl1()
        {
            InitializeComponent();
        }

        /// <summary>The text typed when OK was chosen.</summary>
        public string DeleteText { get; set; }
    }
}
