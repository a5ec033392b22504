/*
 * Cash tab view model for the order ticket, built by the parameterless OrderTicketTabViewModel
 * constructor.
 */
namespace PTPresentation.ViewModels
{
    public class OrderTicketCashTabViewModel : OrderTicketTabViewModel
    {
        public OrderTicketCashTabViewModel() : base()
        {
        }
    }
}
