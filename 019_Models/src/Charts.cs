/*
 * Declares an empty internal class named Charts with no fields or methods.
 */
using System.Windows.Controls;


namespace Models
{
    class Charts
    {
		
	}
}
