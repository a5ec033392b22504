namespace Models
{
    /// <summary>
    /// Marks a view model that backs a whole form.
    /// </summary>
    public interface FormViewModel
    {
    }
}
