/*
 * Two activation states, with Activated as 0 and Deactivated as 1.
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteViewModelAction
    {
        Activated,
        Deactivated
    }
}
