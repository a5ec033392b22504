/*
 * Options ticket view model that passes its initial strike to TicketViewModel.
 */
namespace PTPresentation.ViewModels
{
    public class OptionsTicketViewModel: TicketViewModel
    {
        public OptionsTicketViewModel(decimal initialStrike) : base(initialStrike)
        {
        }
    }
}
