/*
 * Holds three static routed UI commands created with no text or name; the private constructor
 * stops instances.
 */
using System.Windows.Input;
using Models;

namespace PTPresentation.Commands
{
	public class QuoteCommands
	{
		private QuoteCommands() { }

		public static readonly RoutedUICommand CutCommand = new RoutedUICommand();

		public static readonly RoutedUICommand CopyCommand = new RoutedUICommand();

		public static readonly RoutedUICommand PasteCommand = new RoutedUICommand();
	}
}
