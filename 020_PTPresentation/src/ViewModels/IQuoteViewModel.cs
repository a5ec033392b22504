using Models;
using System;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Contract for a quote view model: the request and quote it shows, the order entry values the
    /// user edits, and the events it raises.
    /// </summary>
    public interface IQuoteViewModel
    {
        /// <summary>
        /// Gets the quote request
        /// </summary>
        IQuoteRequest QuoteRequest { get; }

        /// <summary>
        /// Gets the quote
        /// </summary>
        IQuote Quote { get; }

        /// <summary>
        /// Gets or sets the amount
        /// </summary>
        ulong Amount { get; set; }

        /// <summary>
        /// Gets or sets the order mode
        /// </summary>
        OrderMode OrderMode { get; set; }

        /// <summary>
        /// Gets or sets whether the user is a customer
        /// </summary>
        bool IsCustomer { get; set; }

        /// <summary>
        /// Gets or sets whether the chart menu is visible
        /// </summary>
        bool IsChartMenuVisible { get; set; }

        /// <summary>
        /// Occurs when an order action is performed
        /// </summary>
        event EventHandler<OrderArgs> Action_Performed;

        /// <summary>
        /// Occurs when the activation state changes
        /// </summary>
        event EventHandler<ActivationArgs> Action_Activation;
    }
}
