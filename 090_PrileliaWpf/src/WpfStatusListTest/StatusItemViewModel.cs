namespace WpfStatusListTest
{
    /// <summary>
    /// One line of a status list: a message, its level, and the property it is about (if any).
    /// </summary>
    public class StatusItemViewModel
    {
        public StatusItemViewModel(string text, StatusEnum status)
        {
            Text = text;
            Status = status;
        }

        public string Text { get; }

        public StatusEnum Status { get; }

        public string PropertyName { get; set; }
    }
}
